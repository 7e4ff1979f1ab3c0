/*
 * Holds a sequence number with integer and text period values.
 */
using System;

namespace Excel.Aging
{
    public class period
    {
        public int seq { get; set; }
        public int iperiod { get; set; }
        public String vperiod { get; set; }
    }
}
