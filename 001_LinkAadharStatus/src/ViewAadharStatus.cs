/*
 * Checks each PAN and Aadhaar pair from a worksheet against an online link-status page and writes
 * the result back to the same workbook. The Validate button reads the sheet into dtExcelsheet and
 * loads the page. Each DocumentCompleted then either picks the next row whose third column is
 * empty or passes the current page to PrintAadharPanValue. PrintAadharPanValue fills the form or
 * records "Yes"/"No" and reloads, so the work runs as a chain of page loads rather than a loop.
 * When no unchecked row is left, or the connection drops, ExportToExcel rewrites the workbook, the
 * file is opened, and the process exits.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Net;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using Microsoft.Office.Interop.Excel;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Threading;
using System.Resources;
using System.Runtime.InteropServices;
using System.Net.NetworkInformation;
using DataTable = System.Data.DataTable;
using Application = Microsoft.Office.Interop.Excel.Application;

namespace LinkAadharStatus
{
    public partial class ViewAadharStatus : Form
    {
        /// <summary>
        /// Page text from the last load; PrintAadharPanValue reads it to find out which page state
        /// it is on.
        /// </summary>
        string strpagesource;
        /// <summary>
        /// Workbook path taken from the text box on Validate. Both ExportToExcel and
        /// OpenAadharPanCorrectionFile use it.
        /// </summary>
        string strFilePath;
        string strExcelFileName;
        /// <summary>
        /// Replaced by ReadExcelToDataTable. Columns 0, 1 and 2 hold PAN, Aadhaar and result, and
        /// an empty result marks a row as still to be checked.
        /// </summary>
        DataTable dtExcelsheet = new DataTable();
        /// <summary>
        /// Each pick in DocumentCompleted overwrites these. They are passed to PrintAadharPanValue
        /// on every load of the status page.
        /// </summary>
        string strPanValid = "ABCDE1234F", strAadharValid = "123456789012";
        string strMessageboxHeading = "AadharPanValidate";
        /// <summary>
        /// intNextRow is the next row to scan; after a row is picked it has already moved past it,
        /// so the row being checked is intNextRow - 1, kept in intLastCheckedRow. CntValidPA is 1
        /// only when the previous row is finished and a new one may be picked.
        /// </summary>
        int intNextRow = 0; int intLastCheckedRow = 0; int CntValidPA = 1;
        /// <summary>
        /// Used only by ExportToExcel, around starting and ending the Excel instance.
        /// </summary>
        CommonModule commonmodule = new CommonModule();
        public ViewAadharStatus()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Acts on the page text after each load. A result is stored in column 2 of row
        /// intNextRow - 1 and the page is reloaded. An expired session retries the same row.
        /// Otherwise the form is filled and submitted.
        /// </summary>
        public void PrintAadharPanValue(string strPanValid, string strAadharValid)
        {
            // Snapshot of the page. The checks below run against this text even after one of them
            // has started a reload.
            strpagesource = webBrowser1.DocumentText;

            if (strpagesource.Contains("Your PAN is linked to Aadhaar Number"))
            {
                CntValidPA = 1;
                // intNextRow has already moved past the row being checked, so its result goes to
                // intNextRow - 1.
                intLastCheckedRow = intNextRow - 1;
                dtExcelsheet.Rows[intLastCheckedRow][2] = "Yes";
                Thread.Sleep(1000);
                WebPageLoad();
            }
            // Any of these four messages counts as a "No" result for the row.
            if ((strpagesource.Contains("Invalid PAN. Please retry") || strpagesource.Contains("Invalid PAN or Aadhaar Number") || strpagesource.Contains("Link Aadhaar request is not found for the given PAN and Aadhaar Number")) || strpagesource.Contains("PAN does not exist."))
            {
                CntValidPA = 1;
                intLastCheckedRow = intNextRow - 1;
                dtExcelsheet.Rows[intLastCheckedRow][2] = "No";
                Thread.Sleep(1000);
                WebPageLoad();
            }

            if (strpagesource.Contains("Session has expired"))
            {
                CntValidPA = 1;
                // Stepping intNextRow back makes the next scan pick this same row again.
                intNextRow--;
                WebPageLoad();
            }
            // Fills the PAN box when the page asks for it.
            if (strpagesource.Contains("Please enter PAN"))
            {
                Thread.Sleep(1000);
                webBrowser1.Document.GetElementById("ViewAadhaarLinkStatus_panNo").InnerText = strPanValid;
            }

            // The text is read again before the Aadhaar check.
            strpagesource = webBrowser1.DocumentText;

            if (strpagesource.Contains("Please enter your Aadhaar Number"))
            {
                webBrowser1.Document.GetElementById("aadhaarNo").InnerText = strAadharValid;
                // Submitting the form starts a new load, which comes back through
                // DocumentCompleted with CntValidPA above 1.
                HtmlElement element = webBrowser1.Document.GetElementById("ViewAadhaarLinkStatus");
                if (element != null)
                {
                    element.InvokeMember("submit");
                }
            }
        }

        private void ViewAadharStatus_Load(object sender, EventArgs e)
        {
        }
        private void webBrowser1_DocumentCompleted(object sender, WebBrowserDocumentCompletedEventArgs e)
        {
            // Shows progress as table size against the scan position, so "Total Records : 10 / 4"
            // means rows 0 to 3 have been passed.
            lblStatus.Text = "Total Records : " + dtExcelsheet.Rows.Count.ToString() + " / " + intNextRow.ToString();
            // DocumentCompleted can fire for other URLs or frames; only loads of the status page
            // move the process on.
            if (e.Url.ToString().Contains("https://www1.incometaxindiaefiling.gov.in/e-FilingGS/Services/ViewAadhaarLinkStatus.html"))
            {
                bool blnRecordFound = false;
                // Equal to 1 only after a reload that followed a recorded result, an expired
                // session or the first load. Loads after a form submit skip the scan and go
                // straight to reading the result.
                if (CntValidPA == 1)
                {
                    // Rows already holding "Yes" or "No" are stepped over, so a sheet that was
                    // partly done earlier resumes at its first empty result.
                    while (dtExcelsheet.Rows.Count > intNextRow)
                    {
                        if (dtExcelsheet.Rows[intNextRow][2].ToString() == "")
                        {
                            strPanValid = dtExcelsheet.Rows[intNextRow][0].ToString();
                            strAadharValid = dtExcelsheet.Rows[intNextRow][1].ToString();
                            intNextRow++;
                            blnRecordFound = true;
                            break;
                        }
                        intNextRow++;
                        // The scan reached the end without finding an unchecked row, so the rows are
                        // saved, the file is opened and the process ends.
                        if (intNextRow == dtExcelsheet.Rows.Count) 
                        {
                            ExportToExcel(dtExcelsheet, strFilePath);
                            MessageBox.Show("Aadhar Pan Already Validated Successfully.", strMessageboxHeading, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                            lblStatus.Text = "Wait While Generating Excel File";
                            OpenAadharPanCorrectionFile();
                            lblStatus.Text = "";
                            Environment.Exit(0);
                        }
                        lblStatus.Text = "Total Records : " + dtExcelsheet.Rows.Count.ToString() + " / " + intNextRow.ToString();
                    }
                }

                // Reached when the scan found nothing because intNextRow already equals the row
                // count, and the last checked row has its result. For example, with 3 rows, row 2
                // is picked (intNextRow becomes 3), answered, and the next reload ends here.
                if (!blnRecordFound && dtExcelsheet.Rows[intLastCheckedRow][2].ToString() != "" && CntValidPA == 1)
                {
                    lblStatus.Text = "Wait while export records in excel..";
                    ExportToExcel(dtExcelsheet, strFilePath);
                    lblStatus.Text = "Export All Records In Excel Successfully";
                    MessageBox.Show("Aadhar Pan Validate Successfully.", strMessageboxHeading, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    lblStatus.Text = "";
                    lblStatus.Text = "Wait While Generating Excel File";
                    OpenAadharPanCorrectionFile();
                    lblStatus.Text = "";
                    Environment.Exit(0);
                }
                // Marks a row as in progress, so the load that follows the submit does not pick
                // another row.
                CntValidPA++;

                // Passes the PAN and Aadhaar picked now, or those from an earlier pick when the
                // scan was skipped.
                PrintAadharPanValue(strPanValid, strAadharValid);
            }
        }

        /// <summary>
        /// Opens the workbook with its associated program and blocks until that program exits.
        /// Errors are swallowed, so the callers still go on to Environment.Exit.
        /// </summary>
        private void OpenAadharPanCorrectionFile()
        {
            try
            {
                Process process;
                // A missing file only shows a message.
                if (File.Exists(strFilePath))
                {
                    process = new Process();
                    process.StartInfo.FileName = strFilePath;
                    process.Start();
                    process.WaitForExit();
                }
                else MessageBox.Show("File Not Found", strMessageboxHeading, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            catch (Exception) { }
        }
        /// <summary>
        /// Every check starts from a fresh load of the status page. DocumentCompleted then drives
        /// the next step.
        /// </summary>
        private void WebPageLoad()
        {
            webBrowser1.Navigate("https://www1.incometaxindiaefiling.gov.in/e-FilingGS/Services/ViewAadhaarLinkStatus.html");
            webBrowser1.ScriptErrorsSuppressed = true;

            // A lost connection saves the results gathered so far to the workbook, opens it and
            // ends the process, so rows still empty can be checked on a later run.
            if (CheckForInternetConnection()==false)
            {   
                lblStatus.Text = "Please Check your internet connection...";
                lblStatus.Text = "Wait while export records in excel..";                
                ExportToExcel(dtExcelsheet, strFilePath);
                lblStatus.Text = "Export All Records In Excel Successfully";
                MessageBox.Show("Please Check your internet connection", strMessageboxHeading, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                lblStatus.Text = "Wait While Generating Excel File";
                OpenAadharPanCorrectionFile();
                lblStatus.Text = "";
                Environment.Exit(0);
            }
        }
        /// <summary>
        /// Reads columns A to C of the AadharPanValidate sheet as text. The first row becomes the
        /// column names, and the rest become rows of PAN, Aadhaar and result.
        /// </summary>
        private DataTable ReadExcelToDataTable(string excelPath)
        {
            lblStatus.Text = "Read Excel File";
            OleDbConnection cn = null;
            try
            {
                string strcon = null;
                string extension = Path.GetExtension(excelPath);
                string query = string.Empty;
                List<string> sheetnames = new List<string>();
                sheetnames.Add("AadharPanValidate");

                // The Jet provider opens .xls and the ACE provider opens .xlsx. HDR=NO returns the
                // heading row as data, and IMEX=1 reads mixed columns as text.
                if (extension == ".xls")
                {
                    strcon = @"Provider=Microsoft.Jet.OLEDB.4.0;" + @"Data Source=" + excelPath + ";" + @"Extended Properties='Excel 8.0;HDR=NO;IMEX=1'";
                }
                else if (extension == ".xlsx")
                {
                    strcon = @"Provider=Microsoft.ACE.OLEDB.12.0;" + @"Data Source=" + excelPath + ";" + @"Extended Properties='Excel 12.0 Xml;HDR=NO;IMEX=1'";
                }

                cn = new OleDbConnection(strcon);
                cn.ConnectionString = strcon;
                cn.Open();
                
                // Builds "SELECT * FROM [AadharPanValidate$A:C]".
                query = string.Format("SELECT * FROM [{0}${1}:{2}]", sheetnames[0], "A", "C");
                OleDbCommand cmd = new OleDbCommand(query, cn);
                cmd.CommandTimeout = 600000;
                Thread.Sleep(2000);
                OleDbDataReader reader = cmd.ExecuteReader();
                int intCount = reader.FieldCount;
                DataTable tb = new DataTable();
                string[] rowValues = new string[intCount];
                Thread.Sleep(2000);

                while (reader.Read())
                {
                    // rowValues is reused for every row, so it is cleared first. A cell whose read
                    // throws stays null instead of keeping the previous row's value.
                    Array.Clear(rowValues, 0, rowValues.Length);

                    for (int i = 0; i < intCount; i++)
                    {       
                        try
                        {
                            rowValues[i] = reader.GetValue(i).ToString().Trim();
                            
                        }
                        catch (Exception) { }
                    }
                    // The first row read supplies the column names.
                    if (tb.Columns.Count == 0)
                    {
                        for (int i = 0; i < rowValues.Count(); i++)
                            tb.Columns.Add(rowValues[i].ToString());

                        // When the headings are Pan and Aadhar, a repeated PAN and Aadhaar pair
                        // makes Rows.Add throw.
                        tb.PrimaryKey = new DataColumn[] { tb.Columns["Pan"], tb.Columns["Aadhar"] };
                    }

                    // Rows with an empty first cell are left out. Any ".00" text is removed from
                    // the Aadhaar value.
                    if (rowValues[0] != "")
                        if (rowValues.Count() == 3)
                            tb.Rows.Add(rowValues[0], rowValues[1].Replace(".00", string.Empty), rowValues[2]);
                }
                // The heading row was also added as data. Because it was added and never accepted,
                // Delete removes it outright, so row 0 is the first real record.
                tb.Rows[0].Delete();
                                
                cn.Close();
                return tb;
            }
            catch (Exception ex) { throw ex; }
            // The workbook is let go on the error path too.
            finally { if (cn != null) cn.Close(); }
        }
        /// <summary>
        /// Disables the button for the rest of the run. Being offline only shows a message here,
        /// because WebPageLoad checks again and exits if still offline.
        /// </summary>
        private void btnAadharPanValidate_Click(object sender, EventArgs e)
        {
            lblStatus.Text = "Verifying Internet Connection...";
            btnAadharPanValidate.Enabled = false;

            if (CheckForInternetConnection() == false)
                MessageBox.Show("Please Check your internet connection", strMessageboxHeading, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            lblStatus.Text = "";
            strFilePath = txtExcelFilePath.Text;
            try { dtExcelsheet = ReadExcelToDataTable(strFilePath); }
            // A file that can't be read leaves the button to try another.
            catch { btnAadharPanValidate.Enabled = true; throw; }
            WebPageLoad();
        }
        /// <summary>
        /// Counts as online only if a stream can be opened on the address. Any exception means
        /// offline, and the call blocks the UI thread until it returns.
        /// </summary>
        public bool CheckForInternetConnection()
        {
            try
            {
                using (var client = new WebClient())
                using (client.OpenRead("http://google.com/generate_204"))
                    return true;
            }
            catch
            {
                return false;
            }            
        }

        /// <summary>
        /// The path box is disabled, so this dialog is the only way to set the source file. The
        /// filter allows .xlsx only.
        /// </summary>
        private void btnSource_Click(object sender, EventArgs e)
        {
            OpenFileDialog openFileDialog1 = new OpenFileDialog();
            openFileDialog1.Filter = "Execl File(*.xlsx)|*.xlsx";
            openFileDialog1.Title = "Please select an Excel file...";
            if (openFileDialog1.ShowDialog() == DialogResult.OK)
            {
                strExcelFileName = openFileDialog1.FileName;
                txtExcelFilePath.Text = strExcelFileName;
                if (string.IsNullOrEmpty(strExcelFileName)) MessageBox.Show("Please select an Excel file for proceed with Aadhar pan validate..!", strMessageboxHeading, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Rewrites the workbook at strFilePath from the table: it clears everything under row 1,
        /// writes the headings to row 1, then writes the rows below them.
        /// </summary>
        public void ExportToExcel(DataTable DataTable, string ExcelFilePath = null)
        {
            try
            {
                int columnsCount;
                // Stops on a null table or one with no columns.
                if (DataTable == null || (columnsCount = DataTable.Columns.Count) == 0)
                    throw new Exception("ExportToExcel: Null or empty input table!\n");

                // load excel, and open the workbook
                commonmodule.StoreExcelProcess();
                // StoreExcelProcess and GetExcelProcess run on either side of starting this Excel
                // instance. KillProcess is called on both the success and the error path.
                Application oExcel = new Application();
                commonmodule.GetExcelProcess();

                Thread.Sleep(1000);
                Workbook workbook = oExcel.Workbooks.Open(this.strFilePath);

                // single worksheet
                Worksheet workSheet = workbook.Sheets[1];

                // Deletes row 2 to the last sheet row (1048576) across columns A to CZ, so no
                // leftover rows remain below the new data.
                Range dataRange = workSheet.get_Range("A2", "CZ1048576");
                dataRange.Delete();

                // Sets whole-number format on column B of the active sheet, from row 1 down to the
                // last data row. With 3 rows that is "B1:B4", so the Aadhaar numbers show as plain
                // digits.
                oExcel.get_Range("B1:B" + (DataTable.Rows.Count + 1).ToString()).NumberFormat = "0";                
                // column headings               
                object[] header = new object[columnsCount];
                for (int i = 0; i < columnsCount; i++)
                    header[i] = DataTable.Columns[i].ColumnName;

                Range headerRange = workSheet.get_Range((Range)(workSheet.Cells[1, 1]), (Range)(workSheet.Cells[1, columnsCount]));
                headerRange.Value = header;
                headerRange.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightGray);
                headerRange.Font.Bold = true;

                // DataCells
                int rowsCount = DataTable.Rows.Count;
                // Builds all values in one array so they are written to the sheet in a single
                // assignment.
                object[,] cells = new object[rowsCount, columnsCount];

                for (int j = 0; j < rowsCount; j++)
                    for (int i = 0; i < columnsCount; i++)
                        cells[j, i] = DataTable.Rows[j][i];

                // Data starts at row 2, under the headings. With 3 rows and 3 columns the target
                // is A2:C4.
                workSheet.get_Range((Range)(workSheet.Cells[2, 1]), (Range)(workSheet.Cells[rowsCount + 1, columnsCount])).Value = cells;

                // Alerts are turned off before Save so no Excel prompt holds up the save.
                oExcel.DisplayAlerts = false;
                workbook.Save();
              
                commonmodule.KillProcess();
                commonmodule.releaseObject(workSheet);
                commonmodule.releaseObject(oExcel);
            }
            catch (Exception Ex)
            {
                commonmodule.KillProcess();
                throw Ex;
            }
        }
    }
}
