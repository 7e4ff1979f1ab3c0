/*
 * Builds a FIFO ageing report of ledger balances from the database and writes it to an Excel
 * workbook with EPPlus. The constructor unpacks a '~'-separated parameter string into DataAccess
 * settings and the form's filter controls. ExportReport then queries balances, entries and ageing
 * periods, filling the static asondate, cpr and clntr; WriteReport reads those to lay out the
 * sheet. ExportReport must run before WriteReport, and GetPeriod needs asondate and cpr already
 * set by ExportReport. On load the form runs both steps and disposes itself; the Export button
 * runs them again and shows the saved path.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Excel.Aging;
using OfficeOpenXml;

namespace Excel
{
    public partial class Form1 : Form
    {
        /// <summary>
        /// Ageing buckets read from the ageing period table in sno order; GetPeriod and WriteReport
        /// both read this list.
        /// </summary>
        public static List<period> cpr = null;
        /// <summary>
        /// One entry per client that passed the balance check; replaced on every ExportReport call.
        /// </summary>
        public static List<ClientRecords> clntr = null;
        public static DateTime asondate;
        public static string Filename;
        /// <summary>
        /// dptype is prepended to every table name in the ExportReport queries; reptype "CR"
        /// switches to the credit side, any other value gives the debit side.
        /// </summary>
        public string dptype, reptype;
        public Form1(string para)
        {
            InitializeComponent();

            // Indexes 1-4 are connection settings and company, 5-8 the date, client id, agent code
            // and minimum balance, 9 and 11 are "Y" flags, 10 picks order 1-4, 12-14 file name,
            // table prefix and report type; fewer than 15 parts throws IndexOutOfRangeException.
            string[] d = para.Split('~');
            DataAccess.Segment = d[1].Trim();
            DataAccess.SqlDatabase = d[2].Trim();
            DataAccess.SqlPassword = d[3].Trim();
            DataAccess.Company = d[4].Trim();
            dfAsOnDate.Text = d[5].Trim();
            df3.Text = d[6].Trim();
            df5.Text = d[7].Trim();
            dfMinDebit.Text = d[8].Trim();          
          
            if (d[9].Trim() == "Y")
            {
                this.cbClientAcOnly.Checked = true;
            }
            if (d[10].Trim() == "1")
            {
                this.rb1.Checked = true;
            }
            else if (d[10].Trim() == "2")
            {
                this.rb2.Checked = true;
            }
            else if (d[10].Trim() == "3")
            {
                this.rb3.Checked = true;
            }
            else if (d[10].Trim() == "4")
            {
                this.rb4.Checked = true;
            }
            if (d[11].Trim() == "Y")
            {
                this.cb1.Checked = true;
            }

            // These three values are not trimmed, so surrounding spaces stay in the file name, the
            // table prefix and the "CR" comparison.
            Filename = d[12];
           
            dptype = d[13];
            reptype = d[14];
        }

        private void button1_Click(object sender, EventArgs e)
        {
            ExportReport();
            // The workbook is written next to the executable and its full path is shown.
            MessageBox.Show(WriteReport(new DirectoryInfo(Path.GetDirectoryName(Application.ExecutablePath))));
        }

        /// <summary>
        /// Builds filter fragments from the form, runs three queries, then ages each client's
        /// outstanding entries first-in-first-out into period buckets stored in clntr.
        /// </summary>
        public void ExportReport()
        {
            string filter = string.Empty;
            string brok = string.Empty;
            string group = string.Empty;
            string status = string.Empty;
            string clientonly = string.Empty;
            double minamt = 0.0,cr=0,db=0;
            DateTime dr;

            string[] _Sql = new string[3];

            if (this.df3.Text != string.Empty)
            {
                // Single quotes are doubled so the id stays inside the SQL literal.
                group = "and a.clientid = '" + df3.Text.Replace("'", "''") + "'  ";
            }

            if (dfMinDebit.Text != string.Empty)
            {
                // TryParse sets minamt to 0 on failure, so the filter stays empty and the later
                // BAL check keeps any positive balance.
                if (double.TryParse(dfMinDebit.Text, out minamt))
                {
                    if (reptype == "CR")
                    {
                        // Appended after the HAVING clause's positive-balance test, so it further
                        // limits balances to at least minamt.
                        filter = " and (sum(nvl(a.credit,0)) - sum(nvl(a.debit,0))) >= " + minamt.ToString();
                    }
                    else
                    {
                        filter = " and (sum(nvl(a.debit,0)) - sum(nvl(a.credit,0))) >= " + minamt.ToString();
                    }
                }
                else
                {
                    filter = string.Empty;
                }
            }


            if (this.df5.Text != string.Empty)
            {
                brok = " and b.subbrokcode = '" + df5.Text.Replace("'", "''") + "' ";
            }

            if (cb1.Checked == true)
            {
                // The excluded status codes differ by segment; the filter applies only when the
                // box is ticked.
                if (DataAccess.Segment == "DP")
                {
                    status = " and status not in ('04', '05') ";
                }
                else
                {
                    status = " and status not in ('05') ";
                }
            }

            if (cbClientAcOnly.Checked == true)
            {
                // Keeps only parties whose panno is set.
                clientonly = " and b.panno is not null ";
            }

            clntr = new List<ClientRecords>();
            // ParseExact throws FormatException unless the masked text is a full dd-MM-yyyy date;
            // the queries below use dd-MMM-yyyy text.
            asondate = DateTime.ParseExact(dfAsOnDate.Text, "dd-MM-yyyy", null);          
            cpr = new List<Excel.Aging.period>();

            if (reptype == "CR")
            {
                // In CR mode the cr column holds the debit total, the amount that offsets the
                // oldest credits, and bal is credit minus debit; rows are ordered by subbrokcode
                // (column 4) then clientid.
                _Sql[0] = "select  a.clientid, substr(b.name,1,40) name, sum(nvl(a.debit,0)) cr, b.subbrokcode,  sum(nvl(a.credit,0) - nvl(a.debit,0)) bal,b.fhmob,b.opendate,c.des , d.name subname,nvl(h.clientid,'N') holding " +
"from  " + dptype + "partytrn a, " + dptype + "partymst b," + dptype + "codemaster c, " + dptype + "agentmaster d ,(select distinct clientid from " + dptype + "holdingmst) h " +
"where  wdate <= '" + asondate.ToString("dd-MMM-yyyy") + "' " + 
" and a.clientid = b.clientid and c.type(+) = '12' and b.status = c.code(+) " +
" and b.subbrokcode= d.agentcode(+) " +
" and  b.clientid=h.clientid(+) " +
"and groupcode='Sundry Debtors/Creditors' " + group + brok + status + clientonly +
" group by  a.clientid, substr(b.name,1,40), b.subbrokcode,b.fhmob,b.opendate,c.des, d.name,nvl(h.clientid,'N')" +
"  having   Sum( nvl(a.credit,0) - nvl(a.debit,0)) >0" + filter +
" order by  4,1";

                // Credit is aliased as Debit so the ageing loop reads one column name in both
                // modes; entries for all clients come oldest first within each client.
                _Sql[1] = "SELECT clientid,wdate, credit Debit FROM  "+ dptype + "PARTYTRN " +
"WHERE  Wdate <= '" + asondate.ToString("dd-MMM-yyyy") + "' and nvl(credit,0)> 0 ORDER BY clientid, wdate , controlno";
            }
            else
            {
                _Sql[0] = "select  a.clientid, substr(b.name,1,40) name, sum(nvl(a.credit,0)) cr, b.subbrokcode,  sum(nvl(a.debit,0) - nvl(a.credit,0)) bal,b.fhmob,b.opendate,c.des , d.name subname,nvl(h.clientid,'N') holding " +
"from  " + dptype + "partytrn a, " + dptype + "partymst b," + dptype + "codemaster c, " + dptype + "agentmaster d ,(select distinct clientid from " + dptype + "holdingmst) h " +
"where  wdate <= '" + asondate.ToString("dd-MMM-yyyy") + "' " +
" and a.clientid = b.clientid and c.type(+) = '12' and b.status = c.code(+) " +
" and b.subbrokcode= d.agentcode(+) " +
" and  b.clientid=h.clientid(+) " +
"and groupcode='Sundry Debtors/Creditors' " + group + brok + status + clientonly +
" group by  a.clientid, substr(b.name,1,40), b.subbrokcode,b.fhmob,b.opendate,c.des, d.name,nvl(h.clientid,'N')" +
"  having   Sum( nvl(a.Debit,0) - nvl(a.Credit,0)) >0" + filter +
" order by  4,1";

                _Sql[1] = "SELECT clientid,wdate, Debit  FROM  "+dptype+"PARTYTRN " +
"WHERE  Wdate <= '" + asondate.ToString("dd-MMM-yyyy") + "' and nvl(debit,0)> 0 ORDER BY clientid, wdate , controlno";

            }

            // A null periodto becomes 181 and its label ends in "Above", so the open-ended bucket
            // still has a numeric limit for GetPeriod.
            _Sql[2] = "select  sno,nvl(periodto,181) iperiod,  periodfrom||' TO '||nvl(to_char(periodto),'Above') period from "+dptype+"ageingperiod where rectype=1 order by sno";
            
            System.Data.DataSet ds = DataAccess.getds(_Sql);
            // createConstraints is false, so entries whose client is not in table 0 are simply
            // never reached instead of breaking a constraint.
            ds.Relations.Add("AGE", ds.Tables[0].Columns["CLIENTID"], ds.Tables[1].Columns["CLIENTID"], false);
            period d;
            foreach (System.Data.DataRow dr2 in ds.Tables[2].Rows)
            {
                d = new period();
                d.seq = Convert.ToInt32(dr2["sno"].ToString());
                d.iperiod = Convert.ToInt32(dr2["iperiod"].ToString());
                d.vperiod = dr2["period"].ToString();
                cpr.Add(d);
            }
            ClientRecords p;
            

            foreach (System.Data.DataRow row in ds.Tables[0].Rows)
            {
                // The check is strictly greater while the SQL filter uses >=, so a balance exactly
                // equal to minamt is dropped here.
                if (Convert.ToDouble(row["BAL"].ToString()) > minamt)
                {
                    p = new ClientRecords();
                    p.Clientid = row["clientid"].ToString();
                    p.ClientName = row["name"].ToString();
                    p.SubCode = row["subbrokcode"].ToString();
                    p.SubName = row["subname"].ToString();
                    p.Mobile = row["fhmob"].ToString();
                    // The outer join leaves 'N' when the client has no holding row, otherwise the
                    // client id, which becomes "Y".
                    if (row["holding"].ToString() == "N")
                    {
                        p.Holding = "N";
                    }
                    else
                    {
                        p.Holding = "Y";
                    }
                    DateTime t;
                    // If opendate does not parse, OpDate keeps its default value.
                    if (DateTime.TryParse( row["opendate"].ToString(),out t))
                    {
                        p.OpDate =t;
                    }
                    p.Status = row["des"].ToString();

                    // cr is the offsetting pool; db is reset and then holds each entry's amount in
                    // turn.
                    cr = Convert.ToDouble(row["cr"].ToString());
                    db = 0.0;
                    // i is the last used slot in p.pl; a slot is taken only for a period not yet
                    // present.
                    int i = -1;
                    foreach (System.Data.DataRow rvc in row.GetChildRows(ds.Relations[0]))
                    {
                        db = Convert.ToDouble(rvc["Debit"].ToString());
                        dr = Convert.ToDateTime(rvc["wdate"].ToString());
                        // FIFO example: cr 150 with entries 100, 80, 50 gives cr 50 after the
                        // first, 30 of the second aged with cr now 0, then all 50 of the third
                        // aged.
                        if (cr > 0 && cr >= db)
                        {
                            cr = cr - db;
                        }
                        else if (db > cr)
                        {
                            db = db - cr;
                            cr = 0;
                            // The unmatched part is bucketed by how old this entry is on the as-on
                            // date.
                            int loc = GetPeriod(dr);

                            if (p.pl != null)
                            {
                                // An existing bucket for this period accumulates the amount
                                // instead of taking a new slot.
                                if (p.pl.Where(x => x != null && x.loc == loc).Count() > 0)
                                {
                                    foreach (pLocation p1 in p.pl)
                                    {
                                        if (p1 != null && p1.loc == loc)
                                        {
                                            p1.amt = p1.amt + db;

                                        }
                                    }
                                }
                                else
                                {
                                    i++;
                                    p.pl[i] = new pLocation();
                                    p.pl[i].amt = db;
                                    p.pl[i].loc = loc;
                                }
                            }
                            else
                            {
                                i++;
                                p.pl[i] = new pLocation();
                                p.pl[i].amt = db;
                                p.pl[i].loc = loc;
                            }
                        }

                    }
                    clntr.Add(p);
                }
            }
        }


        /// <summary>
        /// Counts whole days from dt to asondate and returns the seq of the first period, in cpr
        /// order, whose iperiod is at least that; e.g. with limits 30, 60, 181 an entry 45 days old
        /// gets the second period's seq.
        /// </summary>
        public static int GetPeriod(DateTime dt)
        {
            int days = asondate.Subtract(dt).Days;



            foreach (period c in cpr)
            {
                if (days <= c.iperiod)
                {
                    return c.seq;
                }
            }

            // Ages beyond every limit fall back to the number of periods.
            return cpr.Count;
        }

        /// <summary>
        /// Writes clntr and cpr to an "Ageing" sheet in outputDir and returns the file path; the
        /// file is first deleted if it exists, with any delete error only shown.
        /// </summary>
        public string WriteReport(DirectoryInfo outputDir)
        {
            FileInfo newFile = new FileInfo(outputDir.FullName + @"\" + Form1.Filename);
            if (newFile.Exists)
            {
                try
                {
                    newFile.Delete();
                    newFile = new FileInfo(outputDir.FullName + @"\" + Form1.Filename);
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message);
                }
            }
            using (ExcelPackage xlPackage = new ExcelPackage(newFile))

            {
                var myWorksheet = xlPackage.Workbook.Worksheets.Add("Ageing");
                // Rows 4 and 5 hold the two-line headers, so data starts at row 6 and serial
                // numbers are i - 5.
                int i = 6;

                myWorksheet.Cells[1, 1].Value = DataAccess.Company.Replace('#',' ');
                if (reptype == "CR")
                {
                    myWorksheet.Cells[3, 1].Value = "Creditors Ageing Report As On " + dfAsOnDate.Text;
                }
                else
                {
                    myWorksheet.Cells[3, 1].Value = "Ageing Report As On " + dfAsOnDate.Text;
                }
                myWorksheet.Cells[4, 1].Value = "Sr. No.";
                myWorksheet.Cells[4, 2].Value = "Branch";
                myWorksheet.Cells[4, 3].Value = "Ac Open";
                myWorksheet.Cells[5, 3].Value = "Date";
                myWorksheet.Cells[4, 4].Value = "Client id";
                myWorksheet.Cells[4, 5].Value = "Client"; myWorksheet.Cells[5, 5].Value = "Name";
                myWorksheet.Cells[4, 6].Value = "Ac Status";
                myWorksheet.Cells[4, 7].Value = "Phone no";

                foreach (period k in cpr)
                {
                    // Period seq k maps to column 7 + k, so seqs 1..n fill columns 8 to 7 + n,
                    // Total sits at 8 + n and Holding at 9 + n.
                    myWorksheet.Cells[4, 7 + k.seq].Value = "Between";
                    myWorksheet.Cells[5, 7 + k.seq].Value = k.vperiod;
                }
                int _colcnt = cpr.Count;

                myWorksheet.Cells[4, 8 + _colcnt].Value = "Total";
                myWorksheet.Cells[4, 9 + _colcnt].Value = "Holding";
                myWorksheet.Cells[5, 9 + _colcnt].Value = "Flag";
                double _totamt;
                foreach (ClientRecords rc in clntr)
                {

                    _totamt = 0;

                    myWorksheet.Cells[i, 1].Value = (i - 5);
                    myWorksheet.Cells[i, 2].Value = rc.SubCode;
                    myWorksheet.Cells[i, 3].Value = rc.OpDate.ToString("dd-MM-yyyy") ;
                    myWorksheet.Cells[i, 4].Value = rc.Clientid;
                    myWorksheet.Cells[i, 5].Value = rc.ClientName;
                    myWorksheet.Cells[i, 6].Value = rc.Status;
                    myWorksheet.Cells[i, 7].Value = rc.Mobile;
                    // Buckets are zero-filled first so periods with nothing outstanding show 0.00
                    // instead of a blank.
                    myWorksheet.Cells[i, 8, i, 8 + _colcnt].Value = 0.00;
                    foreach (pLocation l in rc.pl)
                    {
                        if (l != null)
                        {
                            // Each bucket lands in the column of its period seq and adds to the
                            // row total.
                            myWorksheet.Cells[i, 7 + l.loc].Value = l.amt;

                            _totamt = _totamt + l.amt;
                        }

                    }

                    myWorksheet.Cells[i, 8 + _colcnt].Value = _totamt;
                    myWorksheet.Cells[i, 9 + _colcnt].Value = rc.Holding;
                    i++;
                }


                // Rows 1-2 across all report columns are merged for the company name.
                using (ExcelRange rng = myWorksheet.Cells[1, 1, 2, 9 + _colcnt])
                {
                    rng.Merge = true;
                    rng.Style.HorizontalAlignment = OfficeOpenXml.Style.ExcelHorizontalAlignment.Center;
                    rng.Style.VerticalAlignment = OfficeOpenXml.Style.ExcelVerticalAlignment.Center;

                    rng.Style.Font.Bold = true;
                    rng.Style.Font.Size = 20;
                    rng.Style.Font.Color.SetColor(System.Drawing.Color.Blue);


                }

                using (ExcelRange rng = myWorksheet.Cells[3, 1, 3, 9 + _colcnt])
                {
                    rng.Merge = true;
                    rng.Style.HorizontalAlignment = OfficeOpenXml.Style.ExcelHorizontalAlignment.Center;
                    rng.Style.VerticalAlignment = OfficeOpenXml.Style.ExcelVerticalAlignment.Center;

                    rng.Style.Font.Bold = true;
                    rng.Style.Font.Size = 18;
                    rng.Style.Font.Color.SetColor(System.Drawing.Color.Green);


                }

                using (ExcelRange rng = myWorksheet.Cells[4, 1, 5, 9 + _colcnt])
                {
                    rng.Style.HorizontalAlignment = OfficeOpenXml.Style.ExcelHorizontalAlignment.Center;
                    rng.Style.VerticalAlignment = OfficeOpenXml.Style.ExcelVerticalAlignment.Center;

                    rng.Style.Font.Bold = true;
                    rng.Style.Font.Size = 10;
                    rng.Style.Font.Color.SetColor(System.Drawing.Color.BlueViolet);

                    rng.AutoFitColumns(10.00);

                }

                using (ExcelRange rng = myWorksheet.Cells[4, 1, i, 9 + _colcnt])
                {
                    // The argument is a minimum column width for the auto-fit.
                    rng.AutoFitColumns(9 + _colcnt);
                }
                // After the loop i is the first blank row, so totals go two rows below and each
                // sum spans row 6 to i.
                myWorksheet.Cells[i + 2, 1].Value = "**Total";
                foreach (period k in cpr)
                {
                    myWorksheet.Cells[i + 2, 7 + k.seq].Formula = "sum(" +
                        myWorksheet.Cells[6, 7 + k.seq].Address + ":" + myWorksheet.Cells[i, 7 + k.seq].Address + ")"; 
                }

                myWorksheet.Cells[i + 2, 8 + _colcnt].Formula = "sum(" +
                        myWorksheet.Cells[6, 8 + _colcnt].Address + ":" + myWorksheet.Cells[i, 8 + _colcnt].Address + ")"; 


                using (ExcelRange rng = myWorksheet.Cells[i + 2, 1, i + 2, 9 + _colcnt])
                {
                    rng.Style.HorizontalAlignment = OfficeOpenXml.Style.ExcelHorizontalAlignment.Center;
                    rng.Style.VerticalAlignment = OfficeOpenXml.Style.ExcelVerticalAlignment.Center;

                    rng.Style.Font.Bold = true;
                    rng.Style.Font.Size = 10;
                    rng.Style.Font.Color.SetColor(System.Drawing.Color.BlueViolet);

                    rng.AutoFitColumns(10.00);

                }

                // Two-decimal format covers every bucket and total cell, the totals row included.
                using (ExcelRange rng = myWorksheet.Cells[6, 8, i + 2, 8 + _colcnt])
                {
                    rng.Style.Numberformat.Format = "#0.00";
                }
                // Evaluates the sum formulas so their values are stored in the saved file.
                myWorksheet.Calculate();
               xlPackage.Save();
            }
            return newFile.FullName;
        }

        private void Form1_Load(object sender, EventArgs e)
        {          
            // ValidatingType makes the masked boxes parse their text as these types when
            // validated.
            dfMinDebit.ValidatingType = typeof(double);
            dfAsOnDate.ValidatingType = typeof(DateTime);

            // The report is produced as soon as the form loads, and Dispose closes the form
            // afterwards.
            ExportReport(); this.WriteReport(new DirectoryInfo(Path.GetDirectoryName(Application.ExecutablePath)));
            this.Dispose();
        }

        private void df3_Validating(object sender, CancelEventArgs e)
        {
            // Fills the name from partymst; when no name comes back the id is cleared, so
            // ExportReport adds no client filter.
            if (df3.Text != string.Empty)
            {
                df4.Text = DataAccess.getstrdata("select name from partymst where clientid ='" + df3.Text.Replace("'", "''") + "'");
            }
            else
            {
                df4.Text = string.Empty;
            }
            if (df4.Text == string.Empty)
            {
                df3.Text = string.Empty;
            }
        }

        private void df5_Validating(object sender, CancelEventArgs e)
        {
            if (df5.Text != string.Empty)
            {
                // Same lookup pattern for the agent code: an unknown code is cleared and the agent
                // filter is dropped.
                df6.Text = DataAccess.getstrdata("select name from agentmaster where agentcode='" + df5.Text.Replace("'", "''") + "'");
            }
            else
            {
                df6.Text = string.Empty;
            }
            if (df6.Text == string.Empty)
            {
                df5.Text = string.Empty;

            }
        }

      
    }
}
