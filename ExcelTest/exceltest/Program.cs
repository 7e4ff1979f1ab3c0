/*
 * Opens comment.xlsx read-only and, for each comment on the active sheet, prints its anchor cell
 * address and text beside that cell's numeric value, then waits for a key.
 */
using System;
using Syncfusion.XlsIO;

namespace ExcelTest {
    class Program {
        static void Main(string[] args) {
            var engine = new ExcelEngine();
            var application = engine.Excel;
            var workbook = application.Workbooks.OpenReadOnly("comment.xlsx");
            var worksheet = workbook.ActiveSheet;

            foreach (ICommentShape comment in worksheet.Comments) {
                // Row and Column are the note's anchor cell.
                var cell = worksheet.Range[comment.Row, comment.Column];
                // The anchor cell's Number is printed as the expected value, so the cell and its
                // note can be compared side by side.
                Console.WriteLine($"Cell {cell.AddressLocal} - actual comment: {comment.Text} - expected: {cell.Number}");
            }
            Console.WriteLine();
            Console.WriteLine("Press any key to continue...");
            Console.ReadKey();
        }
    }
}
