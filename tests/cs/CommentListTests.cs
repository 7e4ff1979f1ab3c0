/*
 * Builds a workbook whose second sheet is active, with notes on two numbered cells, plus a note on
 * the first sheet that must not be listed. It then runs exceltest.exe in that folder and compares
 * its printed lines. ActiveTab 1 is zero-based and picks the sheet named Active. Standard input is
 * closed so that the final keypress prompt returns at once.
 */
using System.Diagnostics;
using System.IO;
using OfficeOpenXml;
using Xunit;

namespace Tests
{
    public class CommentListTests
    {
        [Fact]
        public void ListsTheNotesOfTheActiveSheet()
        {
            string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
            using (ExcelPackage package = new ExcelPackage(new FileInfo(Path.Combine(dir, "comment.xlsx"))))
            {
                package.Workbook.Worksheets.Add("Other").Cells[1, 1].AddComment("not listed", "me");
                ExcelWorksheet sheet = package.Workbook.Worksheets.Add("Active");
                sheet.Cells[2, 3].Value = 12.5;
                sheet.Cells[2, 3].AddComment("twelve and a half", "me");
                sheet.Cells[4, 1].Value = 7.0;
                sheet.Cells[4, 1].AddComment("seven", "me");
                package.Workbook.View.ActiveTab = 1;
                package.Save();
            }

            ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "exceltest.exe") + "\"");
            start.WorkingDirectory = dir;
            start.UseShellExecute = false;
            start.RedirectStandardInput = true;
            start.RedirectStandardOutput = true;
            using (Process program = Process.Start(start))
            {
                program.StandardInput.Close();
                string output = program.StandardOutput.ReadToEnd();
                program.WaitForExit();
                // Expected values print as 12.5 and 7, with no trailing .0 for the whole number.
                Assert.Equal(new[] { "Cell C2 - actual comment: twelve and a half - expected: 12.5", "Cell A4 - actual comment: seven - expected: 7", "", "Press any key to continue..." },
                    output.TrimEnd().Split('\n'));
            }
        }
    }
}
