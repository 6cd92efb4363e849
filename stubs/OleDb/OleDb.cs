// Stand-in for the Jet and ACE OLE DB providers that read a workbook as a table. They are Windows
// components and Mono has no OleDb, so these classes are compiled into LinkAadharStatus where
// there is no Windows (the types in source win over System.Data's, warning CS0436). They carry
// only the members that the program calls, and read the workbook through NPOI as the provider
// does with HDR=NO and IMEX=1: every row is data, a number comes back as a double, text as a
// string and an empty cell as DBNull.
using System.Collections.Generic;
using System.Data.Common;
using System.IO;
using System.Text.RegularExpressions;
using NPOI.SS.UserModel;
using NPOI.SS.Util;

namespace System.Data.OleDb
{
    public sealed class OleDbConnection
    {
        internal IWorkbook Workbook;

        public OleDbConnection(string connectionString)
        {
            ConnectionString = connectionString;
        }

        public string ConnectionString { get; set; }

        // The connection string's Data Source names the workbook.
        public void Open()
        {
            var settings = new DbConnectionStringBuilder { ConnectionString = ConnectionString };
            using (var stream = File.OpenRead((string)settings["Data Source"]))
                Workbook = WorkbookFactory.Create(stream);
        }

        public void Close()
        {
            Workbook = null;
        }
    }

    public sealed class OleDbCommand
    {
        private static readonly Regex Select = new Regex(@"^SELECT \* FROM \[(?<sheet>[^$\]]+)\$(?<first>[A-Z]+):(?<last>[A-Z]+)\]$", RegexOptions.IgnoreCase);
        private readonly string commandText;
        private readonly OleDbConnection connection;

        public OleDbCommand(string cmdText, OleDbConnection connection)
        {
            commandText = cmdText;
            this.connection = connection;
        }

        // The workbook is read at once; there is nothing to wait for.
        public int CommandTimeout { get; set; }

        // SELECT * FROM [Sheet$A:C]: that sheet's columns, from its first row to its last used row.
        public OleDbDataReader ExecuteReader()
        {
            var query = Select.Match(commandText.Trim());
            if (!query.Success)
                throw new InvalidOperationException("Syntax error in query: " + commandText);
            string name = query.Groups["sheet"].Value;
            var sheet = connection.Workbook.GetSheet(name)
                ?? throw new InvalidOperationException("The Microsoft Jet database engine could not find the object '" + name + "$'.");
            int first = CellReference.ConvertColStringToIndex(query.Groups["first"].Value);
            int last = CellReference.ConvertColStringToIndex(query.Groups["last"].Value);
            var rows = new List<object[]>();
            for (int row = 0; row <= sheet.LastRowNum && sheet.PhysicalNumberOfRows > 0; row++)
            {
                var values = new object[last - first + 1];
                for (int column = first; column <= last; column++)
                    values[column - first] = Value(sheet.GetRow(row)?.GetCell(column));
                rows.Add(values);
            }
            return new OleDbDataReader(rows, last - first + 1);
        }

        private static object Value(ICell cell)
        {
            var type = cell == null ? CellType.Blank : cell.CellType == CellType.Formula ? cell.CachedFormulaResultType : cell.CellType;
            switch (type)
            {
                case CellType.Numeric:
                    return cell.NumericCellValue;
                case CellType.String:
                    return cell.StringCellValue.Length == 0 ? DBNull.Value : (object)cell.StringCellValue;
                case CellType.Boolean:
                    return cell.BooleanCellValue;
                default:
                    return DBNull.Value;
            }
        }
    }

    public sealed class OleDbDataReader
    {
        private readonly List<object[]> rows;
        private int current = -1;

        internal OleDbDataReader(List<object[]> rows, int fieldCount)
        {
            this.rows = rows;
            FieldCount = fieldCount;
        }

        public int FieldCount { get; }

        public bool Read() => ++current < rows.Count;

        public object GetValue(int ordinal) => rows[current][ordinal];
    }
}
