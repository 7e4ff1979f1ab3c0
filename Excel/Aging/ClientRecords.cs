/*
 * Holds one client's record with credit, balance, status, holding and an array of per-location
 * amounts.
 */
using System;

namespace Excel.Aging
{
    public class ClientRecords
    {
        public String Clientid { get; set; }
        public String ClientName { get; set; }
        public double Credit { get; set; }
        public String SubCode { get; set; }
        public String SubName { get; set; }
        public double Bal { get; set; }
        public String Mobile { get; set; }
        public DateTime OpDate { get; set; }
        public String Status { get; set; }
        public int loc { get; set; }
        public String Holding { get; set; }
        /// <summary>
        /// Ten slots, each null until the caller assigns a pLocation.
        /// </summary>
        public pLocation[] pl = new pLocation[10];
    }
}
