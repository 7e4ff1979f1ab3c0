using System;

namespace Excel.Aging
{
    public class period
    {
        public int seq { get; set; }
        public int iperid { get; set; }
        public String vperiod { get; set; }
    }
}
