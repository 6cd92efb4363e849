// Stand-in for Excel's automation library (Microsoft.Office.Interop.Excel). Excel and COM can't
// be had here, so this assembly carries that name with only the types and members that
// LinkAadharStatus calls, and does their work on .xls and .xlsx files through NPOI: it opens and
// saves workbooks by the file's extension, clears ranges, writes values as Excel takes typed-in
// values, and sets bold text, font colours, number formats and column widths. As Excel, it refuses
// an address past the sheet's last row or column and a colour that isn't an OLE colour number.
// Fill colours are taken and not drawn.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.SS.Util;

namespace Microsoft.Office.Interop.Excel
{
    public class Application
    {
        internal Workbook ActiveWorkbook;

        public Application()
        {
            Workbooks = new Workbooks(this);
        }

        public Workbooks Workbooks { get; }

        public Worksheet ActiveSheet => ActiveWorkbook.Sheets[ActiveWorkbook.Book.ActiveSheetIndex + 1];

        public bool DisplayAlerts { get; set; }

        // No window is shown: the stand-in has none.
        public bool Visible { get; set; }

        public Range get_Range(object Cell1, object Cell2 = null) => ActiveSheet.get_Range(Cell1, Cell2);
    }

    public class Workbooks
    {
        private readonly Application application;

        internal Workbooks(Application application)
        {
            this.application = application;
        }

        public Workbook Open(string Filename)
        {
            IWorkbook book;
            using (var stream = File.OpenRead(Filename))
                book = WorkbookFactory.Create(stream);
            return application.ActiveWorkbook = new Workbook(book, Filename);
        }

        // Excel names a new workbook's only sheet Sheet1.
        public Workbook Add()
        {
            var book = new HSSFWorkbook();
            book.CreateSheet("Sheet1");
            return application.ActiveWorkbook = new Workbook(book, null);
        }
    }

    public class Workbook
    {
        internal readonly IWorkbook Book;
        private string path;
        private readonly Dictionary<string, ICellStyle> styles = new Dictionary<string, ICellStyle>();

        internal Workbook(IWorkbook book, string path)
        {
            Book = book;
            this.path = path;
        }

        public Sheets Worksheets => new Sheets(this);

        public Sheets Sheets => Worksheets;

        public void Save() => SaveAs(path);

        internal void SaveAs(string Filename)
        {
            using (var stream = File.Create(Filename))
                Book.Write(stream);
            path = Filename;
        }

        // Cells share a style per change made to a style, as NPOI limits how many a workbook holds.
        internal ICellStyle Restyle(ICellStyle from, string change, Action<ICellStyle> apply)
        {
            string key = from.Index + "|" + change;
            if (!styles.TryGetValue(key, out var style))
            {
                style = Book.CreateCellStyle();
                style.CloneStyleFrom(from);
                apply(style);
                styles[key] = style;
            }
            return style;
        }
    }

    public class Sheets
    {
        private readonly Workbook workbook;

        internal Sheets(Workbook workbook)
        {
            this.workbook = workbook;
        }

        public int Count => workbook.Book.NumberOfSheets;

        // Index from 1, as Excel counts sheets.
        public Worksheet this[object Index] => new Worksheet(workbook, workbook.Book.GetSheetAt(Convert.ToInt32(Index) - 1));
    }

    public interface _Worksheet
    {
        string Name { get; set; }
        Range Cells { get; }
        void SaveAs(string Filename);
    }

    public class Worksheet : _Worksheet
    {
        internal readonly Workbook Workbook;
        internal readonly ISheet Sheet;

        internal Worksheet(Workbook workbook, ISheet sheet)
        {
            Workbook = workbook;
            Sheet = sheet;
        }

        internal int LastRow => Workbook.Book.SpreadsheetVersion.LastRowIndex;

        internal int LastColumn => Workbook.Book.SpreadsheetVersion.LastColumnIndex;

        public string Name
        {
            get => Sheet.SheetName;
            set => Workbook.Book.SetSheetName(Workbook.Book.GetSheetIndex(Sheet), value);
        }

        public Range Cells => new Range(this, 0, 0, LastRow, LastColumn);

        public RangeProperty Range => new RangeProperty(this);

        // Each cell is an address ("A2", "B1:B51") or a Range; two give the block between them.
        public Range get_Range(object Cell1, object Cell2 = null)
        {
            Range first = Resolve(Cell1), second = Cell2 == null ? first : Resolve(Cell2);
            return new Range(this, Math.Min(first.Top, second.Top), Math.Min(first.Left, second.Left),
                Math.Max(first.Bottom, second.Bottom), Math.Max(first.Right, second.Right));
        }

        public void SaveAs(string Filename) => Workbook.SaveAs(Filename);

        private Range Resolve(object cell)
        {
            if (cell is Range range)
                return range;
            var address = CellRangeAddress.ValueOf(cell.ToString());
            if (address.LastRow > LastRow || address.LastColumn > LastColumn)
                throw new COMException("Exception from HRESULT: 0x800A03EC", unchecked((int)0x800A03EC));
            return new Range(this, address.FirstRow, address.FirstColumn, address.LastRow, address.LastColumn);
        }
    }

    public class RangeProperty
    {
        private readonly Worksheet worksheet;

        internal RangeProperty(Worksheet worksheet)
        {
            this.worksheet = worksheet;
        }

        public Range this[object Cell1, object Cell2 = null] => worksheet.get_Range(Cell1, Cell2);
    }

    public class Range
    {
        private readonly Worksheet worksheet;
        internal readonly int Top, Left, Bottom, Right;

        internal Range(Worksheet worksheet, int top, int left, int bottom, int right)
        {
            this.worksheet = worksheet;
            Top = top;
            Left = left;
            Bottom = bottom;
            Right = right;
        }

        // Row and column count from 1 within this range; setting a cell writes its value.
        public dynamic this[object RowIndex, object ColumnIndex]
        {
            get => CellRange(Convert.ToInt32(RowIndex), Convert.ToInt32(ColumnIndex));
            set => CellRange(Convert.ToInt32(RowIndex), Convert.ToInt32(ColumnIndex)).Value = value;
        }

        public Range EntireColumn => new Range(worksheet, 0, Left, worksheet.LastRow, Right);

        public Range EntireRow => new Range(worksheet, Top, 0, Bottom, worksheet.LastColumn);

        public Interior Interior => new Interior();

        public Font Font => new Font(this);

        // COM's late binding ignores case, and the program asks for "font".
        public Font font => Font;

        public object NumberFormat
        {
            set
            {
                var format = worksheet.Workbook.Book.CreateDataFormat().GetFormat(value.ToString());
                for (int row = Top; row <= Bottom; row++)
                    for (int column = Left; column <= Right; column++)
                    {
                        var cell = Cell(row, column);
                        cell.CellStyle = worksheet.Workbook.Restyle(cell.CellStyle, "format " + value, style => style.DataFormat = format);
                    }
            }
        }

        // A 2-D array fills the range from its top left cell, a 1-D array its first row, and a
        // single value every cell.
        public object Value
        {
            set
            {
                for (int row = Top; row <= Bottom; row++)
                    for (int column = Left; column <= Right; column++)
                    {
                        int i = row - Top, j = column - Left;
                        if (value is object[,] block)
                        {
                            if (i < block.GetLength(0) && j < block.GetLength(1))
                                Write(Cell(row, column), block[i, j]);
                        }
                        else if (value is object[] line)
                        {
                            if (i == 0 && j < line.Length)
                                Write(Cell(row, column), line[j]);
                        }
                        else
                            Write(Cell(row, column), value);
                    }
            }
        }

        public object Value2
        {
            set => Value = value;
        }

        // Rows below the range move up into its place.
        public void Delete()
        {
            var sheet = worksheet.Sheet;
            foreach (var cell in ExistingCells())
                cell.Row.RemoveCell(cell);
            if (Bottom < sheet.LastRowNum)
                sheet.ShiftRows(Bottom + 1, sheet.LastRowNum, Top - Bottom - 1);
        }

        public void AutoFit()
        {
            int last = -1;
            foreach (var cell in ExistingCells())
                last = Math.Max(last, cell.ColumnIndex);
            for (int column = Left; column <= last; column++)
                worksheet.Sheet.AutoSizeColumn(column);
        }

        internal IEnumerable<ICell> ExistingCells()
        {
            var cells = new List<ICell>();
            var sheet = worksheet.Sheet;
            for (int row = Top; row <= Math.Min(Bottom, sheet.LastRowNum); row++)
            {
                var cellsRow = sheet.GetRow(row);
                if (cellsRow == null)
                    continue;
                foreach (var cell in cellsRow.Cells)
                    if (cell.ColumnIndex >= Left && cell.ColumnIndex <= Right)
                        cells.Add(cell);
            }
            return cells;
        }

        internal void Restyle(string change, Action<ICellStyle> apply)
        {
            foreach (var cell in ExistingCells())
                cell.CellStyle = worksheet.Workbook.Restyle(cell.CellStyle, change, apply);
        }

        // A new font like the style's own, with one change.
        internal void Refont(ICellStyle style, Action<IFont> apply)
        {
            var book = worksheet.Workbook.Book;
            var font = book.CreateFont();
            font.CloneStyleFrom(style.GetFont(book));
            apply(font);
            style.SetFont(font);
        }

        // An OLE colour is 0x00BBGGRR; an .xls file holds the nearest colour of its palette.
        internal void SetFontColor(IFont font, int ole)
        {
            byte red = (byte)ole, green = (byte)(ole >> 8), blue = (byte)(ole >> 16);
            if (worksheet.Workbook.Book is HSSFWorkbook book)
                font.Color = book.GetCustomPalette().FindSimilarColor(red, green, blue).Indexed;
            else
                ((NPOI.XSSF.UserModel.XSSFFont)font).SetColor(new NPOI.XSSF.UserModel.XSSFColor(new[] { red, green, blue }));
        }

        private Range CellRange(int row, int column) =>
            new Range(worksheet, Top + row - 1, Left + column - 1, Top + row - 1, Left + column - 1);

        private ICell Cell(int row, int column)
        {
            var cellsRow = worksheet.Sheet.GetRow(row) ?? worksheet.Sheet.CreateRow(row);
            return cellsRow.GetCell(column) ?? cellsRow.CreateCell(column);
        }

        // As typed into Excel: a leading apostrophe keeps text as text, text that reads as a number
        // becomes a number, and an empty value leaves the cell blank.
        private static void Write(ICell cell, object value)
        {
            switch (value)
            {
                case null:
                case DBNull _:
                case string text when text.Length == 0:
                    cell.SetBlank();
                    break;
                case string text when text.StartsWith("'"):
                    cell.SetCellValue(text.Substring(1));
                    break;
                case string text when double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out double number):
                    cell.SetCellValue(number);
                    break;
                case string text:
                    cell.SetCellValue(text);
                    break;
                case DateTime date:
                    cell.SetCellValue(date);
                    break;
                case bool flag:
                    cell.SetCellValue(flag);
                    break;
                case IConvertible number when !(number is char):
                    cell.SetCellValue(number.ToDouble(CultureInfo.InvariantCulture));
                    break;
                default:
                    cell.SetCellValue(value.ToString());
                    break;
            }
        }
    }

    public class Interior
    {
        public object Color { get; set; }
    }

    public class Font
    {
        private readonly Range range;

        internal Font(Range range)
        {
            this.range = range;
        }

        // Excel takes a number here: any other value, such as a System.Drawing.Color, is refused.
        public object Color
        {
            set
            {
                int ole = Convert.ToInt32(value);
                range.Restyle("color " + ole, style => range.Refont(style, font => range.SetFontColor(font, ole)));
            }
        }

        public object Bold
        {
            set
            {
                bool bold = Convert.ToBoolean(value);
                range.Restyle("bold " + bold, style => range.Refont(style, font => font.IsBold = bold));
            }
        }
    }
}
