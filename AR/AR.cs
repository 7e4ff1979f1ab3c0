/*
 * Holds indexed byte counters and timestamps on a shared generic base, with enum values as
 * indexes. The timestamp store treats its fixed default date as "never set". Update stamps the
 * current time, RUN measures the time elapsed since that stamp, and IsSet tells stamped slots from
 * untouched ones.
 */
namespace AR
{
    using System;
    using System.ComponentModel;

    public class VarDataByte : VarData<byte>
    {
        public VarDataByte(int capa, byte defvalue = 0) : base(capa, defvalue)
        {
        }

        public void Add(object idx, byte value)
        {
            var t = idx.GetType();
            if (t.IsEnum)
            {
                // The sum is cast back to byte, so in the default unchecked context it wraps: 250
                // plus 10 stores 4.
                this[idx] = (byte)(this[idx] + value);
            }
            else
                throw new Exception("인덱스 접근은 enum 혹은 int 값을 입력하세요");
        }
    }

    public class VarDataDateTime : VarData<DateTime>
    {
        public VarDataDateTime(int capa)
            : base(capa, new DateTime(1982, 11, 23))
        {
        }

        public TimeSpan RUN(int idx)
        {
            var d = Get(idx);
            // An untouched slot still holds the default date, so this returns the time since that
            // date.
            var ts = DateTime.Now - d;
            return ts;
        }
        public TimeSpan RUN(object idx)
        {
            if (idx.GetType().IsEnum)
                return RUN((int)idx);
            throw new Exception("인덱스 접근은 enum 혹은 int 값을 입력하세요");
        }

        [Browsable(false)]
        public void Add(int idx, TimeSpan value)
        {
            if (!(idx < _values.Length))
            {
                // An index past the end grows the array to idx + 1, for example from length 5 to 8
                // for idx 7.
                Array.Resize(ref _values, idx + 1);
                RaiseMessage(string.Format("VAR Size Change {0}", idx + 1), true);
            }
            _values[idx] += value;
        }

        public void Update(int idx)
        {
            this.Set(idx, DateTime.Now, "");
        }
        public void Update(object idx)
        {
            var t = idx.GetType();
            if (t.IsEnum)
            {
                this.Update((int)idx);
            }
            else
                throw new Exception("인덱스 접근은 enum 혹은 int 값을 입력하세요");
        }
        public bool IsSet(object idx)
        {
            // Only the year is compared, so a stamp from the default's year also reads as unset.
            return !(this[idx].Year == defaultvalue.Year);
        }
    }
}
