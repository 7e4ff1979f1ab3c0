// Stand-in for Syncfusion.XlsIO, which is served only with a paid licence key: the members that
// ExcelTest/exceltest/Program.cs calls, handing on to EPPlus 4.5.3.3, which reads the workbook and its notes.
using System.Collections.Generic;
using System.IO;
using System.Linq;
using OfficeOpenXml;

namespace Syncfusion.XlsIO
{
    public class ExcelEngine
    {
        public Application Excel { get; } = new Application();
    }

    public class Application
    {
        public Workbooks Workbooks { get; } = new Workbooks();
    }

    public class Workbooks
    {
        // The file is read into memory and not written back.
        public Workbook OpenReadOnly(string fileName)
        {
            using (FileStream stream = File.OpenRead(fileName))
            {
                return new Workbook(new ExcelPackage(stream));
            }
        }
    }

    public class Workbook
    {
        private readonly ExcelPackage package;

        public Workbook(ExcelPackage package)
        {
            this.package = package;
        }

        public Worksheet ActiveSheet
        {
            get { return new Worksheet(package.Workbook.Worksheets.ElementAt(package.Workbook.View.ActiveTab)); }
        }
    }

    public class Worksheet
    {
        private readonly ExcelWorksheet sheet;

        public Worksheet(ExcelWorksheet sheet)
        {
            this.sheet = sheet;
        }

        public IEnumerable<ICommentShape> Comments
        {
            get { return sheet.Comments.Cast<ExcelComment>().Select(c => new ICommentShape(c)); }
        }

        public RangeIndexer Range
        {
            get { return new RangeIndexer(sheet); }
        }
    }

    public class RangeIndexer
    {
        private readonly ExcelWorksheet sheet;

        public RangeIndexer(ExcelWorksheet sheet)
        {
            this.sheet = sheet;
        }

        // Row and column are one-based, as in the workbook.
        public CellRange this[int row, int column]
        {
            get { return new CellRange(sheet.Cells[row, column]); }
        }
    }

    public class CellRange
    {
        private readonly ExcelRange cell;

        public CellRange(ExcelRange cell)
        {
            this.cell = cell;
        }

        public string AddressLocal
        {
            get { return cell.Address; }
        }

        // A cell that holds no number gives NaN.
        public double Number
        {
            get { return cell.Value is double ? (double)cell.Value : double.NaN; }
        }
    }

    /// <summary>
    /// Syncfusion declares ICommentShape as an interface; here it is a class wrapping an EPPlus
    /// comment, with only Row, Column and Text.
    /// </summary>
    public class ICommentShape
    {
        private readonly ExcelComment comment;

        public ICommentShape(ExcelComment comment)
        {
            this.comment = comment;
        }

        public int Row
        {
            get { return new ExcelAddress(comment.Address).Start.Row; }
        }

        public int Column
        {
            get { return new ExcelAddress(comment.Address).Start.Column; }
        }

        public string Text
        {
            get { return comment.Text; }
        }
    }
}
