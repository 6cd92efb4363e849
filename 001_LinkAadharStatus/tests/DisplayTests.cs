/*
 * Tests the Open and Display Records steps. Workbook writes an .xls into the temp folder with a
 * PAN, Aadhar, Remarks header row on a sheet of the given name; other test classes reuse it. Each
 * test chooses the file through MainWindow's file-dialog answer and clicks Display Records. It
 * then checks the grid's DataTable, the collected message texts and which controls are enabled.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using NPOI.HSSF.UserModel;
using Xunit;

namespace LinkAadharStatus.Tests
{
    public class DisplayTests
    {
        /// <summary>Writes a workbook as a user fills the template; a long value goes in as a number.</summary>
        internal static string Workbook(string name, string sheetName, params object[][] rows)
        {
            // The same name gives the same path, so a rerun overwrites its earlier workbook; each
            // test uses its own name.
            string file = Path.Combine(Path.GetTempPath(), name + ".xls");
            var book = new HSSFWorkbook();
            var sheet = book.CreateSheet(sheetName);
            // The header is always row 0 and data starts at row 1, the layout the template has.
            var all = new[] { new object[] { "PAN", "Aadhar", "Remarks" } }.Concat(rows).ToList();
            for (int row = 0; row < all.Count; row++)
            {
                var cells = sheet.CreateRow(row);
                for (int column = 0; column < all[row].Length; column++)
                {
                    var cell = cells.CreateCell(column);
                    // A long goes in as a numeric cell, and any other non-null value as text. A
                    // null gives a blank cell, and a short row has no later cells at all; a
                    // two-item row, for example, has no Remarks cell.
                    if (all[row][column] is long number)
                        cell.SetCellValue(number);
                    else if (all[row][column] != null)
                        cell.SetCellValue(all[row][column].ToString());
                }
            }
            using (var stream = File.Create(file))
                book.Write(stream);
            return file;
        }

        [Fact]
        public void OpenPutsTheChosenFileInTheBoxAndWarnsWithoutOne()
        {
            // Only the header row, since no data rows are passed.
            string file = Workbook("OpenChoice", "ExportP");
            using (var window = new MainWindow())
            {
                // With the default Answer the file dialog is just closed, so no file is chosen and
                // the window must warn and show the template hint.
                window.Click("btnOpen");
                Assert.Equal("Please select an Excel file for proceed with Aadhar pan validate..!", window.Messages.Single());
                Assert.True(window.Control<Label>("lblReferTemplate").Visible);
                Assert.False(window.Control<Button>("btnDisplayRecords").Enabled);

                window.Open(file);
                Assert.Equal(file, window.Control<TextBox>("txtFile").Text);
                Assert.True(window.Control<Button>("btnDisplayRecords").Enabled);
            }
        }

        [Fact]
        public void DisplayShowsEveryPairWithoutTheHeader()
        {
            // The numeric 210987654321L must come back as the text "210987654321", with no decimal
            // or exponent form.
            string file = Workbook("DisplayPairs", "ExportP",
                new object[] { "ABCDE1234F", "123456789012" },
                new object[] { "PQRSX6789Z", 210987654321L },
                new object[] { "LMNOP4321K", "345678901234", "Yes" });
            using (var window = new MainWindow())
            {
                window.Open(file);
                window.Click("btnDisplayRecords");

                var table = (DataTable)window.Control<DataGridView>("dtGridCertificate").DataSource;
                Assert.Equal(new[] { "ABCDE1234F", "PQRSX6789Z", "LMNOP4321K" }, table.Rows.Cast<DataRow>().Select(row => row[0]));
                Assert.Equal(new[] { "123456789012", "210987654321", "345678901234" }, table.Rows.Cast<DataRow>().Select(row => row[1]));
                // A missing Remarks cell must read as an empty string, not null.
                Assert.Equal(new[] { "", "", "Yes" }, table.Rows.Cast<DataRow>().Select(row => row[2]));
                Assert.Equal("Please Click On 'Bulk Verification'", window.Messages.Last());
                Assert.True(window.Control<Button>("btnBulkVerification").Enabled);
            }
        }

        [Fact]
        public void DisplayRefusesARepeatedPairAndAWorkbookWithoutTheSheet()
        {
            // The second row repeats the first pair with Aadhar as a number; because Display reads
            // it as the same text, the table's unique key on PAN and Aadhar rejects it.
            string repeated = Workbook("DisplayRepeated", "ExportP",
                new object[] { "ABCDE1234F", "123456789012" },
                new object[] { "ABCDE1234F", 123456789012L });
            // The data sits on "Sheet1" rather than "ExportP", so Display must refuse the
            // workbook.
            string otherSheet = Workbook("DisplayOtherSheet", "Sheet1", new object[] { "ABCDE1234F", "123456789012" });
            using (var window = new MainWindow())
            {
                window.Open(repeated);
                window.Click("btnDisplayRecords");
                // Index 1 is the constraint error and index 2 the hint that follows it.
                Assert.Contains("Column 'PAN, Aadhar' is constrained to be unique", window.Messages[1]);
                Assert.Equal("Kindly check in excel file having duplicate Pan and Aadhar.", window.Messages[2]);
                // Another file can be chosen and displayed.
                Assert.True(window.Control<TextBox>("txtFile").Enabled);
                Assert.True(window.Control<Button>("btnOpen").Enabled);
                Assert.True(window.Control<Button>("btnDisplayRecords").Enabled);
            }
            using (var window = new MainWindow())
            {
                window.Open(otherSheet);
                window.Click("btnDisplayRecords");
                Assert.StartsWith("Kindly select proper excel file", window.Messages.Last());
            }
        }
    }
}
