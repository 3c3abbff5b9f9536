// Stand-in for the C1FlexGrid grid control: only what TabPageParameter's Excel export calls.
// The cells are handed on to NPOI, which writes a real .xls workbook.
using System.Collections.Generic;
using System.IO;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;

namespace C1.Win.C1FlexGrid
{
    public class C1FlexGrid
    {
        private readonly Dictionary<(int, int), object> cells_ = new Dictionary<(int, int), object>();
        public RowCollection Rows { get; } = new RowCollection();
        public ColumnCollection Cols { get; } = new ColumnCollection();

        /// <summary>
        /// Any row and column are accepted here, and a cell never set gives null. Cells outside
        /// Rows.Count or Cols.Count are kept but skipped by SaveExcel, whereas the real grid throws
        /// for indices out of range.
        /// </summary>
        public object this[int row, int col]
        {
            get { object value; return cells_.TryGetValue((row, col), out value) ? value : null; }
            set { cells_[(row, col)] = value; }
        }

        public void Clear()
        {
            cells_.Clear();
        }

        public void SaveExcel(string fileName)
        {
            SaveExcel(fileName, "Sheet1");
        }

        // An existing workbook keeps its other sheets; a sheet of the same name is replaced.
        public void SaveExcel(string fileName, string sheetName)
        {
            HSSFWorkbook book;
            if (File.Exists(fileName))
                using (FileStream input = File.OpenRead(fileName)) book = new HSSFWorkbook(input);
            else
                book = new HSSFWorkbook();
            int old = book.GetSheetIndex(sheetName);
            if (old >= 0 && book.NumberOfSheets > 0) book.RemoveSheetAt(old);   // NPOI gives "Sheet1" index 0 in an empty book
            ISheet sheet = book.CreateSheet(sheetName);
            for (int col = 0; col < Cols.Count; col++)
                sheet.SetColumnWidth(col, System.Math.Min(255, Cols[col].Width / 7 + 1) * 256);
            foreach (KeyValuePair<(int, int), object> cell in cells_)
            {
                if (cell.Key.Item1 >= Rows.Count || cell.Key.Item2 >= Cols.Count || cell.Value == null) continue;
                IRow row = sheet.GetRow(cell.Key.Item1) ?? sheet.CreateRow(cell.Key.Item1);
                row.CreateCell(cell.Key.Item2).SetCellValue(cell.Value.ToString());
            }
            using (FileStream output = File.Create(fileName)) book.Write(output);
        }
    }

    public class RowCollection
    {
        public int Count { get; set; } = 50;
    }

    public class Column
    {
        public int Width { get; set; } = 70;
    }

    public class ColumnCollection
    {
        private readonly List<Column> columns_ = new List<Column>();

        public ColumnCollection()
        {
            Count = 10;
        }

        public int Count
        {
            get { return columns_.Count; }
            set
            {
                while (columns_.Count < value) columns_.Add(new Column());
                if (columns_.Count > value) columns_.RemoveRange(value, columns_.Count - value);
            }
        }

        public Column this[int index] { get { return columns_[index]; } }
    }
}
