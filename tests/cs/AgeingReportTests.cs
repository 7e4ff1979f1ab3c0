/*
 * Runs the ageing report form (Form1) through its launch string against the seeded PostgreSQL
 * database and checks the exported workbook, the client list, period bucketing, the lookup fields,
 * the DataAccess helpers, the log writer and the launch key. The constructor empties and refills
 * the tables before each test, because xUnit builds a new instance for every test. The helpers
 * reach private fields and protected event methods through reflection, and Answer closes the modal
 * message boxes the code opens. Several tests end by checking that the connection DataAccess
 * opened last was left closed.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Data.OracleClient;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Excel;
using Excel.Logs;
using Npgsql;
using OfficeOpenXml;
using Xunit;

namespace Tests
{
    public class AgeingReportTests
    {
        // The database that test.sh sets up with stubs/OracleClient/setup-db.sh.
        const string Db = "ageing_test", Password = "test";
        /// <summary>
        /// Private or protected instance members: Form1's control fields, Control's On* event
        /// methods and the message box's text field.
        /// </summary>
        const BindingFlags Hidden = BindingFlags.NonPublic | BindingFlags.Instance;
        /// <summary>
        /// A fresh random temp folder for each test instance, so written workbooks from different
        /// tests never meet.
        /// </summary>
        readonly string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;

        public AgeingReportTests()
        {
            using (NpgsqlConnection db = new NpgsqlConnection("Host=localhost;Database=" + Db + ";Username=sysadm;Password=" + Password))
            {
                db.Open();
                // The ageingnote table is dropped so that the CreateTable check starts without it.
                // Rows of ageingperiod with 1 in the second column give the four bands 0–30,
                // 31–60, 61–90 and 91 upward, where the null upper limit leaves the last band
                // open. C4 nets to zero, C5 is in another group, and C1's entry dated 2027-01-05
                // lies after the as-on date.
                new NpgsqlCommand(@"delete from partymst; delete from partytrn; delete from codemaster; delete from agentmaster;
delete from holdingmst; delete from ageingperiod; drop table if exists ageingnote;
insert into ageingperiod values (1, 1, 0, 30), (2, 1, 31, 60), (3, 1, 61, 90), (4, 1, 91, null), (1, 2, 0, 10);
insert into codemaster values ('12', '01', 'Active'), ('12', '05', 'Closed'), ('13', '04', 'Other type');
insert into agentmaster values ('A1', 'Agent One');
insert into holdingmst values ('C1'), ('C1');
insert into partymst values
 ('C1', 'Alpha', 'A1', '999', '2020-01-15', '01', 'P1', 'Sundry Debtors/Creditors'),
 ('C2', 'Beta', 'ZZ', '888', '2021-06-01', '05', null, 'Sundry Debtors/Creditors'),
 ('C3', 'Gamma', 'A1', '777', '2022-02-02', '04', 'P3', 'Sundry Debtors/Creditors'),
 ('C4', 'Delta', 'A1', '666', '2023-03-03', '01', 'P4', 'Sundry Debtors/Creditors'),
 ('C5', 'Epsilon', 'A1', '555', '2023-03-03', '01', 'P5', 'Bank');
insert into partytrn values
 (1, 'C1', '2026-08-01', 300, null), (2, 'C1', '2026-11-15', 200, null), (3, 'C1', '2026-12-20', 100, null),
 (4, 'C1', '2026-12-25', null, 350), (5, 'C1', '2027-01-05', 999, null), (6, 'C2', '2026-10-01', 500, null),
 (7, 'C3', '2026-12-01', null, 400), (8, 'C3', '2026-12-10', 100, null),
 (9, 'C4', '2026-12-01', 100, null), (10, 'C4', '2026-12-02', null, 100), (11, 'C5', '2026-12-01', 100, null)", db).ExecuteNonQuery();
            }
        }

        // filters: client id~agent code~minimum balance~client accounts only~order~ignore closed accounts
        static Form1 Report(string segment, string filters, string type)
        {
            // Fields in order: report name, segment, database, password, company with # for a
            // space, as-on date, six filters, file name, an empty field, then DR or CR.
            return new Form1("AGEING~" + segment + "~" + Db + "~" + Password + "~Test#Company~31-12-2026~" + filters + "~ageing.xlsx~~" + type);
        }

        ExcelWorksheet Export(Form1 form)
        {
            form.ExportReport();
            // WriteReport gives the path of the workbook it wrote into dir, which is reopened to
            // read the sheet named Ageing.
            return new ExcelPackage(new FileInfo(form.WriteReport(new DirectoryInfo(dir)))).Workbook.Worksheets["Ageing"];
        }

        static object[] Row(ExcelWorksheet sheet, int row, int from, int to)
        {
            // Cell values of one row from column from to column to, both inclusive and one-based.
            return Enumerable.Range(from, to - from + 1).Select(column => sheet.Cells[row, column].Value).ToArray();
        }

        // Closes the message box that show opens and gives its text.
        static string Answer(Action show)
        {
            string text = null;
            Timer timer = new Timer { Interval = 300 };
            timer.Tick += (sender, e) =>
            {
                timer.Stop();
                // The Tick fires inside the modal loop of the box that show opened, so the last
                // open form is that box, and closing it lets show return.
                Form box = Application.OpenForms.Cast<Form>().Last();
                text = (string)box.GetType().GetField("msgbox_text", Hidden).GetValue(box);
                box.Close();
            };
            timer.Start();
            // A Windows Forms timer needs a message loop, which the modal box supplies while show
            // blocks.
            show();
            return text;
        }

        static Control Field(Form1 form, string name)
        {
            // Form1's private control field of that name.
            return (Control)typeof(Form1).GetField(name, Hidden).GetValue(form);
        }

        static void Raise(Control control, string method, EventArgs e)
        {
            // Calls Control's protected On* method, raising the event as a user action would.
            typeof(Control).GetMethod(method, Hidden).Invoke(control, new object[] { e });
        }

        // The state of the connection that DataAccess opened last.
        static ConnectionState LastConnection()
        {
            // Reads DataAccess's private static conn field.
            return ((OracleConnection)typeof(DataAccess).GetField("conn", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null)).State;
        }

        [Fact]
        public void DebtorsReportAgesOpenDebitsFirstInFirstOut()
        {
            ExcelWorksheet sheet = Export(Report("NSE", "~~~N~1~N", "DR"));
            Assert.Equal("Test Company", sheet.Cells[1, 1].Value);
            Assert.Equal("Ageing Report As On 31-12-2026", sheet.Cells[3, 1].Value);
            Assert.Equal(new object[] { "0 TO 30", "31 TO 60", "61 TO 90", "91 TO Above", null, "Flag" }, Row(sheet, 5, 8, 13));
            // FIFO traced for C1: the credit of 350 clears the 300 of August and 50 of the 200 of
            // 15 November. That leaves 150 at 46 days (31–60) and 100 at 11 days (0–30), 250 in
            // all, while the 999 after the as-on date is left out. The flag is Y because C1 has
            // holdingmst rows, and C1 is listed once though it has two.
            Assert.Equal(new object[] { 1.0, "A1", "15-01-2020", "C1", "Alpha", "Active", "999", 100.0, 150.0, 0.0, 0.0, 250.0, "Y" }, Row(sheet, 6, 1, 13));
            // C2's 500 of 1 October is 91 days old on 31 December, so it falls in the open last
            // band.
            Assert.Equal(new object[] { 2.0, "ZZ", "01-06-2021", "C2", "Beta", "Closed", "888", 0.0, 0.0, 0.0, 500.0, 500.0, "N" }, Row(sheet, 7, 1, 13));
            Assert.Equal("**Total", sheet.Cells[10, 1].Value);
            Assert.Equal(new object[] { 100.0, 150.0, 0.0, 500.0, 750.0 }, Row(sheet, 10, 8, 12));
            // C2's agent ZZ is not in agentmaster, so its agent name is empty.
            Assert.Equal(new[] { "Agent One", "" }, Form1.clntr.Select(client => client.SubName));
            Assert.Equal(ConnectionState.Closed, LastConnection());
        }

        [Fact]
        public void CreditorsReportAgesOpenCredits()
        {
            ExcelWorksheet sheet = Export(Report("NSE", "~~~N~1~N", "CR"));
            Assert.Equal("Creditors Ageing Report As On 31-12-2026", sheet.Cells[3, 1].Value);
            // C3 nets to a credit of 300: 400 on 1 December less 100 on 10 December, and 30 days
            // lands it in 0–30. The status is empty because code 04 appears in codemaster only
            // under 13.
            Assert.Equal(new object[] { 1.0, "A1", "02-02-2022", "C3", "Gamma", "", "777", 300.0, 0.0, 0.0, 0.0, 300.0, "N" }, Row(sheet, 6, 1, 13));
            Assert.Null(sheet.Cells[7, 4].Value);
        }

        /// <summary>
        /// Each case gives the client ids expected in order. A minimum balance of 300 keeps only
        /// C2's 500 and drops C1's 250, and the DP segment finds no one.
        /// </summary>
        [Theory]
        [InlineData("NSE", "C1~~~N~1~N", "DR", "C1")]
        [InlineData("NSE", "~ZZ~~N~1~N", "DR", "C2")]
        [InlineData("NSE", "~~000000000300.00~N~1~N", "DR", "C2")]
        [InlineData("NSE", "~~000000000250.00~N~1~N", "CR", "C3")]
        [InlineData("NSE", "~~~Y~1~N", "DR", "C1")]
        [InlineData("NSE", "~~~N~1~Y", "DR", "C1")]
        [InlineData("NSE", "~~~N~1~Y", "CR", "C3")]
        [InlineData("DP", "~~~N~1~Y", "CR", "")]
        public void FiltersOfTheLaunchString(string segment, string filters, string type, string clients)
        {
            Report(segment, filters, type).ExportReport();
            Assert.Equal(clients, string.Join(",", Form1.clntr.Select(client => client.Clientid)));
        }

        [Fact]
        public void BucketByAgeAtThePeriodEdges()
        {
            Report("NSE", "~~~N~1~N", "DR").ExportReport();
            int[] days = { 0, 30, 31, 90, 91, 181, 400 };
            // Band edges are inclusive at both ends: 30 days is still band 1 and 91 starts band 4.
            // GetPeriod relies on asondate and the periods that ExportReport loaded first.
            Assert.Equal(new[] { 1, 1, 2, 3, 4, 4, 4 }, days.Select(age => Form1.GetPeriod(Form1.asondate.AddDays(-age))));
        }

        [Fact]
        public void LookupsFillTheNameOrClearAnUnknownId()
        {
            Form1 form = Report("NSE", "~~~N~1~N", "DR");
            // Each entry holds the id field, the typed id, the name field, the expected name and
            // the id text expected after validation; an unknown id clears both fields.
            foreach (string[] look in new[] { new[] { "df3", "C1", "df4", "Alpha", "C1" }, new[] { "df3", "C9", "df4", "", "" },
                                              new[] { "df5", "A1", "df6", "Agent One", "A1" }, new[] { "df5", "ZZ", "df6", "", "" } })
            {
                Field(form, look[0]).Text = look[1];
                Raise(Field(form, look[0]), "OnValidating", new CancelEventArgs());
                Assert.Equal(new[] { look[3], look[4] }, new[] { Field(form, look[2]).Text, Field(form, look[0]).Text });
                Assert.Equal(ConnectionState.Closed, LastConnection());
            }

            // With a wrong password the lookup throws, and the typed id is left as it was.
            form = new Form1("AGEING~NSE~" + Db + "~wrong~Co~31-12-2026~C1~~~N~1~N~ageing.xlsx~~DR");
            Assert.ThrowsAny<Exception>(() => Raise(Field(form, "df3"), "OnValidating", new CancelEventArgs()));
            Assert.Equal("C1", Field(form, "df3").Text);
        }

        [Fact]
        public void ExportButtonWritesTheReportBesideTheProgramAndSaysWhere()
        {
            string written = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "ageing.xlsx");
            Form1 form = Report("NSE", "~~~N~1~N", "DR");
            // The click writes beside the program, and the box's text is that path; backslashes
            // are turned to slashes so it compares with the path built here.
            Assert.Equal(written, Answer(() => Raise(Field(form, "button1"), "OnClick", EventArgs.Empty)).Replace('\\', '/'));
            Assert.Equal("C1", new ExcelPackage(new FileInfo(written)).Workbook.Worksheets["Ageing"].Cells[6, 4].Value);
            File.Delete(written);
        }

        [Fact]
        public void DataAccessCallsReachTheDatabase()
        {
            Report("NSE", "~~~N~1~N", "DR");
            DataAccess.Excutecomd("insert into agentmaster values ('A9', 'Nine')");
            Assert.True(DataAccess.Exist("select * from agentmaster where agentcode = 'A9'"));
            Assert.True(DataAccess.getrd("select * from agentmaster where agentcode = 'A9'").HasRows);
            Assert.Equal(ConnectionState.Closed, LastConnection());
            // A10 is absent, so this call inserts it.
            DataAccess.insertupdate("update agentmaster set name = 'Ten' where agentcode = 'A10'", "insert into agentmaster values ('A10', 'Ten')");
            Assert.Equal(ConnectionState.Closed, LastConnection());
            // Now A10 exists and is updated to Ten B, as the later listing shows, with no second
            // A10 row.
            DataAccess.insertupdate("update agentmaster set name = 'Ten B' where agentcode = 'A10'", "insert into agentmaster values ('A10', 'Ten')");
            OracleCommand update = new OracleCommand("update agentmaster set name = 'Eleven' where agentcode = 'A11'", null);
            OracleCommand insert = new OracleCommand("insert into agentmaster values ('A11', 'Eleven')", null);
            // Commands built with a null connection still run; A11 is missing, so the insert takes
            // effect.
            DataAccess.executeparam(ref update, ref insert);
            OracleCommand delete = new OracleCommand("delete from agentmaster where agentcode = 'A9'", null);
            DataAccess.Excutecomdparm(ref delete);
            Assert.False(DataAccess.Exist("select * from agentmaster where agentcode = 'A9'"));
            Assert.Equal(new[] { "A1:Agent One", "A10:Ten B", "A11:Eleven" },
                DataAccess.getTable("select * from agentmaster order by 1").Rows.Cast<System.Data.DataRow>().Select(row => row[0] + ":" + row[1]));
            Assert.Equal(ConnectionState.Closed, LastConnection());

            // Run twice: the second pass finds the table and the row already there and adds
            // nothing, which the count of 1 below proves.
            for (int i = 0; i < 2; i++)
            {
                DataAccess.CreateTable("select * from pg_tables where tablename = 'ageingnote'", "create table ageingnote (note varchar(10))");
                Assert.Equal(ConnectionState.Closed, LastConnection());
                DataAccess.insertDatainTable("select * from ageingnote where note = 'x'", "insert into ageingnote values ('x')");
                Assert.Equal(ConnectionState.Closed, LastConnection());
            }
            Assert.Equal("1", DataAccess.getstrdata("select count(*) from ageingnote"));
            // A failing query throws, yet the connection is left closed.
            Assert.ThrowsAny<Exception>(() => DataAccess.Exist("select * from nowhere"));
            Assert.Equal(ConnectionState.Closed, LastConnection());
        }

        [Fact]
        public void GetdbReadsTheEncryptedDisIniOrSaysItIsMissing()
        {
            // The working directory belongs to the whole process, so it is restored in finally.
            string current = Directory.GetCurrentDirectory();
            try
            {
                Directory.SetCurrentDirectory(dir);
                Assert.Equal("DIS.INI NOT FOUND", Answer(DataAccess.getdb));
                File.WriteAllLines("DIS.INI", new[] { lic.licence.Encrypt("ledger9,pass9") });
                DataAccess.getdb();
                // The file's single encrypted line decrypts to database and password split at the
                // comma.
                Assert.Equal(new[] { "ledger9", "pass9" }, new[] { DataAccess.SqlDatabase, DataAccess.SqlPassword });
            }
            finally
            {
                Directory.SetCurrentDirectory(current);
            }
        }

        [Fact]
        public void LogWriterLogsErrorsAndRaisesStatus()
        {
            Report("NSE", "~~~N~1~N", "DR");
            // The missing table does not throw here; the error is written to the log, which is
            // read below.
            DataAccess.Excutecomd("insert into nowhere values (1)");
            LogWriter.Log(new Exception("outer failure", new InvalidOperationException("inner failure")));
            string log = string.Concat(Directory.GetFiles(LogWriter.GetLogPath(), "*.log").Select(File.ReadAllText));
            Assert.Contains("\"nowhere\" does not exist", log);
            Assert.Contains("outer failure", log);
            // An inner exception is logged as its type name, a blank line, Message and its text.
            Assert.Contains("InvalidOperationException" + Environment.NewLine + Environment.NewLine + "Message" + Environment.NewLine + "inner failure", log);

            string raised = null;
            LogWriter.StatusChangeEvent += e => raised = e.Message.Message;
            LogWriter.UpdateStatusMessage("exported");
            Assert.Equal("exported", raised);
        }

        [Fact]
        public void WithoutTheLaunchKeyTheProgramDoesNothing()
        {
            string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Excel.exe");
            // The first argument is a wrong key, so the program must end without writing
            // unlocked.xlsx.
            using (Process program = Process.Start("mono", "\"" + exe + "\" wrong \"AGEING~NSE~" + Db + "~" + Password + "~Co~31-12-2026~~~~N~1~N~unlocked.xlsx~~DR\""))
            {
                Assert.True(program.WaitForExit(60000));
            }
            Assert.False(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "unlocked.xlsx")));
        }
    }
}
