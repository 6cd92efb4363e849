/*
 * Tests the window's start state, the template download and ExportToExcel. Each test reads the
 * written file back with NPOI through Read, which BulkVerificationTests also uses. The export test
 * first fills a file with old rows, so it can show that export overwrites the first sheet and
 * drops rows beyond the table.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using NPOI.HSSF.UserModel;
using NPOI.HSSF.Util;
using NPOI.SS.UserModel;
using Xunit;

namespace LinkAadharStatus.Tests
{
    public class MainWindowTests
    {
        [Fact]
        public void OpensOnTheLinkVerificationTabAlone()
        {
            using (var window = new MainWindow())
            {
                var tabs = window.Control<TabControl>("tabMain");
                // The tab control must hold this one page and no other.
                Assert.Equal(new[] { "PAN and Aadhar link verification" }, tabs.TabPages.Cast<TabPage>().Select(tab => tab.Text));
                Assert.True(tabs.SelectedTab.Visible);
                Assert.True(window.Control<LinkLabel>("lblDownloadTemplate").Visible);
                Assert.True(window.Control<Button>("btnOpen").Enabled);
                Assert.False(window.Control<Button>("btnDisplayRecords").Enabled);
                Assert.False(window.Control<Button>("btnLowerRateExport").Enabled);
            }
        }

        [Fact]
        public void DownloadTemplateWritesTheSheetThatDisplayReads()
        {
            string template = Path.Combine(Application.StartupPath, "LinkPanAadharStatus.xls");
            // Deleting first makes the later read prove that this run wrote the file.
            File.Delete(template);
            using (var window = new MainWindow())
            {
                // Opening the file afterwards fails under Mono 6.8 (README), and is not checked here.
                Record.Exception(() => window.Form.DownLoadTemplate());

                // The first message must name the download path under the startup folder.
                Assert.Contains("Download Path", window.Messages.First());
                Assert.Contains(Application.StartupPath, window.Messages.First());
            }
            var sheet = Read(template).GetSheet("ExportP");
            var header = sheet.GetRow(0);
            Assert.Equal(new[] { "PAN", "Aadhar", "Remarks" }, header.Cells.Select(cell => cell.StringCellValue));
            // Each header cell must be bold and red.
            Assert.All(header.Cells, cell => Assert.True(cell.CellStyle.GetFont(sheet.Workbook).IsBold));
            Assert.All(header.Cells, cell => Assert.Equal(HSSFColor.Red.Index, cell.CellStyle.GetFont(sheet.Workbook).Color));
        }

        [Fact]
        public void ExportWritesTheTableOverTheFirstSheet()
        {
            string file = Path.Combine(Path.GetTempPath(), "ExportWritesTheTable.xls");
            var old = new HSSFWorkbook();
            var oldSheet = old.CreateSheet("ExportP");
            // Five old rows, 0 to 4. After exporting two data rows (rows 1 and 2), rows 3 and 4
            // must no longer hold their old text.
            for (int row = 0; row < 5; row++)
                oldSheet.CreateRow(row).CreateCell(0).SetCellValue("old " + row);
            using (var stream = File.Create(file))
                old.Write(stream);
            var table = new DataTable();
            table.Columns.Add("PAN");
            table.Columns.Add("Aadhar");
            table.Columns.Add("Remarks");
            table.Rows.Add("ABCDE1234F", "123456789012", "Yes");
            table.Rows.Add("PQRSX6789Z", "210987654321", "No");

            using (var window = new MainWindow())
                window.Form.ExportToExcel(table, file);

            var sheet = Read(file).GetSheetAt(0);
            Assert.Equal("PAN", sheet.GetRow(0).GetCell(0).StringCellValue);
            Assert.Equal("Remarks", sheet.GetRow(0).GetCell(2).StringCellValue);
            Assert.Equal("ABCDE1234F", sheet.GetRow(1).GetCell(0).StringCellValue);
            // The Aadhar text is written as a number with format "0", so Excel shows all twelve
            // digits instead of an exponent form.
            Assert.Equal(123456789012, sheet.GetRow(1).GetCell(1).NumericCellValue);
            Assert.Equal("0", sheet.GetRow(1).GetCell(1).CellStyle.GetDataFormatString());
            Assert.Equal("No", sheet.GetRow(2).GetCell(2).StringCellValue);
            // Row 3 may be missing or hold a blank cell; either passes.
            Assert.Equal(CellType.Blank, sheet.GetRow(3)?.GetCell(0)?.CellType ?? CellType.Blank);
            Assert.Null(sheet.GetRow(4)?.GetCell(0));

            // An .xls sheet ends at row 65,536; the number format stops at the last data row.
            for (int row = 2; row < 7000; row++)
                table.Rows.Add("PAN" + row, row.ToString(), "");
            using (var window = new MainWindow())
                window.Form.ExportToExcel(table, file);
            sheet = Read(file).GetSheetAt(0);
            // The loop adds 6,998 rows to the existing two, so 7,000 data rows fill rows 1 to 7000
            // and the last one holds "PAN6999".
            Assert.Equal("PAN6999", sheet.GetRow(7000).GetCell(0).StringCellValue);
            Assert.Equal(7000, sheet.LastRowNum);
        }

        /// <summary>
        /// The stream is closed on return, so the file is free for the next export to overwrite.
        /// </summary>
        internal static IWorkbook Read(string file)
        {
            using (var stream = File.OpenRead(file))
                return WorkbookFactory.Create(stream);
        }
    }
}
