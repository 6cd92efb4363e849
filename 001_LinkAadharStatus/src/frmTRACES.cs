/*
 * Checks PAN and Aadhaar pairs from an Excel sheet against the e-filing Aadhaar link status page,
 * writes "Yes" or "No" into a Remarks column, and saves the table back into the same workbook.
 * Load leaves one tab. Download Template writes a starter workbook. "...." picks a file, and
 * Display reads it through OLE DB into dtExcelsheet and binds it to the grid. Bulk Verification
 * starts a loop run by webBrowser3's DocumentCompleted: each status-page load picks the next row
 * with empty Remarks, fills and submits the page form, and records the reply before navigating
 * again. intNextRow, intLastCheckedRow, CntValidPA and the current PAN and Aadhaar are shared
 * across these page loads; completion or loss of connectivity detaches the handler and enables
 * Export.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Excel = Microsoft.Office.Interop.Excel;

namespace LinkAadharStatus
{
    public partial class frmTRACES : Form
    {
        public frmTRACES()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Raw HTML of webBrowser3's current page, searched by PrintAadharPanValue for fixed
        /// message texts to decide the outcome for the current row.
        /// </summary>
        string strpagesource;
        /// <summary>
        /// Caption used on every message box in this form.
        /// </summary>
        string strProductName = "Link Pan Aadhar Status";
        /// <summary>
        /// Path of the workbook loaded by Display; Export writes back into this same file and then
        /// opens it.
        /// </summary>
        string strFilePath;
        string strExcelFileName;
        /// <summary>
        /// Rows of the loaded sheet, read by position: column 0 PAN, 1 Aadhaar, 2 Remarks. An empty
        /// Remarks marks a row still to be checked; the grid is bound to this table, so Remarks
        /// written during verification show there.
        /// </summary>
        System.Data.DataTable dtExcelsheet = new System.Data.DataTable();

        /// <summary>
        /// PAN and Aadhaar of the row picked by the last scan, kept across page loads so they are
        /// still at hand after the submit round trip.
        /// </summary>
        string strPanValid = string.Empty;
        string strAadharValid = string.Empty;

        /// <summary>
        /// Index of the next row to scan in dtExcelsheet. After a row is picked, the row being
        /// checked is intNextRow - 1.
        /// </summary>
        int intNextRow = 0;
        /// <summary>
        /// Index of the row that last received a result. intLastCheckedRow &gt; 0 means partial
        /// results exist that are worth exporting.
        /// </summary>
        int intLastCheckedRow = 0;

        /// <summary>
        /// Step counter of the page-driven loop. At 1 the next status-page load scans for a pending
        /// row; every status-page load adds one; a recorded result or an expired session sets it
        /// back to 1.
        /// </summary>
        int CntValidPA = 1;

        CommonModule commonmodule = new CommonModule();

        /// <summary>
        /// Starts one round of the loop: keeps the grid scrolled near the last answered row, checks
        /// connectivity and navigates webBrowser3 to the status page. Navigate returns at once and
        /// the work happens when DocumentCompleted fires, so a caller inside that handler returns
        /// before the next page arrives.
        /// </summary>
        private void WebPageLoad()
        {
            if (intLastCheckedRow < dtGridCertificate.Rows.Count - 1)
            {
                if (intLastCheckedRow > 7)
                {
                    // Keeps the current row on screen, e.g. row 10 puts row 3 at the top.
                    dtGridCertificate.FirstDisplayedScrollingRowIndex = intLastCheckedRow - 7;
                }
            }

            if (!CheckForInternetConnection())
            {
                MessageForBreaKInInternetConnection();
                return;
            }

            webBrowser3.Navigate("https://www1.incometaxindiaefiling.gov.in/e-FilingGS/Services/ViewAadhaarLinkStatus.html");
            webBrowser3.ScriptErrorsSuppressed = true;

            // Second check after navigation has started; on failure the handler is detached, so
            // the page that may still arrive is not processed.
            if (!CheckForInternetConnection())
            {
                MessageForBreaKInInternetConnection();
                return;
            }
        }

        /// <summary>
        /// Any successful read of the fixed URL counts as online; any exception, including an HTTP
        /// error status that WebClient throws on or a timeout, counts as offline. The call blocks
        /// the UI thread until it returns.
        /// </summary>
        private bool CheckForInternetConnection()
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
        /// Keeps the two pop-ups to once per run of the form; the labels below are still updated on
        /// every call.
        /// </summary>
        bool IsMessageShownForInternetConnection = false;
        /// <summary>
        /// Handles loss of connectivity at any point of the loop: shows the notice, enables Export
        /// so partial Remarks can be saved, and detaches webBrowser3_DocumentCompleted, which ends
        /// the loop since nothing in this form attaches it again.
        /// </summary>
        private void MessageForBreaKInInternetConnection()
        {
            lblBasedOnExcel.Text = "Please check your internet connection";
            if (IsMessageShownForInternetConnection == false)
            {
                MessageBox.Show("Please check your internet connection", strProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);

                if (intLastCheckedRow > 0)
                {
                    MessageBox.Show("Kindly click on 'Export' and Save with excel file.\nAfter gets internet connection we can continue\nWith pending Pan-Adhar Link Status.", strProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }

                btnLowerRateExport.Enabled = true;

                IsMessageShownForInternetConnection = true;
            }

            lblPlsWait.Refresh();
            lblPlsWait.Left = 220;
            lblPlsWait.Refresh();
            lblPlsWait.Text = "Please check your internet connection";

            if (dtGridCertificate.Rows.Count > 0)
            {
                btnLowerRateExport.Enabled = true;

                if (intLastCheckedRow > 0)
                {
                    lblReferTemplate.Refresh();
                    lblReferTemplate.Text = " Note :- Kindly click on 'Export' and Save with excel file.\n              After gets internet connection we can continue \n              With pending Pan-Aadhar Link Status.";
                    lblReferTemplate.Refresh();
                    lblReferTemplate.Visible = true;
                    lblReferTemplate.Refresh();
                }
            }

            webBrowser3.DocumentCompleted -= webBrowser3_DocumentCompleted;
        }

        /// <summary>
        /// Drives the loop for loads of the status page only; loads of any other URL get just the
        /// connectivity checks. With CntValidPA at 1 it scans for the next pending row or ends the
        /// run when none remain; otherwise it hands the page straight to PrintAadharPanValue.
        /// </summary>
        private void webBrowser3_DocumentCompleted(object sender, WebBrowserDocumentCompletedEventArgs e)
        {
            // intNextRow counts rows scanned, not rows answered.
            lblBasedOnExcel.Text = "Total Records : " + dtExcelsheet.Rows.Count.ToString() + " / " + intNextRow.ToString();

            if (!CheckForInternetConnection())
            {
                MessageForBreaKInInternetConnection();
                return;
            }

            // Contains matches on the whole URL string, so the same page with a query string or
            // fragment also passes.
            if (e.Url.ToString().Contains("https://www1.incometaxindiaefiling.gov.in/e-FilingGS/Services/ViewAadhaarLinkStatus.html"))
            {
                bool IsPendingRowFound = false;

                if (CntValidPA == 1)
                {
                    // Example: with Remarks "Yes", "", "" and intNextRow 0, the scan skips row 0,
                    // picks row 1 and leaves intNextRow at 2.
                    while (dtExcelsheet.Rows.Count > intNextRow)
                    {
                        if (dtExcelsheet.Rows[intNextRow][2].ToString() == "")  
                        {
                            strPanValid = dtExcelsheet.Rows[intNextRow][0].ToString();
                            strAadharValid = dtExcelsheet.Rows[intNextRow][1].ToString();
                            intNextRow = intNextRow + 1;
                            IsPendingRowFound = true;
                            break;
                        }
                        else
                        {
                            intNextRow = intNextRow + 1;
                            // Reaching the end here means every remaining row already had Remarks.
                            // When row intLastCheckedRow also has Remarks, as it does after any
                            // answer, the check below the loop shows its own completion messages
                            // as well.
                            if (intNextRow == dtExcelsheet.Rows.Count)
                            {
                                MessageBox.Show("Aadhar Pan Already Validated Successfully.", strProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                                btnLowerRateExport.Enabled = true;
                                MessageBox.Show("Please Click On 'Export'", strProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                                lblPlsWait.Refresh();
                                lblPlsWait.Text = "Please Click On Export";
                                lblPlsWait.Refresh();
                                btnLowerRateExport.Enabled = true;
                                webBrowser3.DocumentCompleted -= webBrowser3_DocumentCompleted;
                            }

                            lblBasedOnExcel.Text = "Total Records : " + dtExcelsheet.Rows.Count.ToString() + " / " + intNextRow.ToString();
                        }
                    }
                }

                // intLastCheckedRow is still 0 on a first run where every Remarks was already
                // filled.
                if (!IsPendingRowFound && dtExcelsheet.Rows[intLastCheckedRow][2].ToString() != "" && CntValidPA == 1)
                {
                    // Normal finish: with 3 pending rows, after row 2 gets its answer intNextRow
                    // is 3 and intLastCheckedRow 2, so the scan does not run and this branch ends
                    // the run.
                    MessageBox.Show("Aadhar Pan Validate Successfully.", strProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    btnLowerRateExport.Enabled = true;
                    MessageBox.Show("Please Click On 'Export'", strProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    lblBasedOnExcel.Text = "";
                    lblPlsWait.Refresh();
                    lblPlsWait.Text = "Please Click On Export";
                    lblPlsWait.Refresh();
                    btnLowerRateExport.Enabled = true;
                    webBrowser3.DocumentCompleted -= webBrowser3_DocumentCompleted;
                    return;
                }

                // From here until a result resets it to 1, further loads of the status page reuse
                // the current row instead of advancing intNextRow.
                CntValidPA = CntValidPA + 1;
                // Status-page loads with CntValidPA above 1 skip the scan and come straight here,
                // so the same row's values are used to read the reply or to fill the form again.
                PrintAadharPanValue(strPanValid, strAadharValid);
            }

            if (!CheckForInternetConnection())
            {
                MessageForBreaKInInternetConnection();
                return;
            }
        }

        /// <summary>
        /// Reads the loaded page and acts on the texts it finds: it records Yes or No for the
        /// current row, retries the row after an expired session, or fills the PAN and Aadhaar
        /// boxes and submits. The checks are separate ifs, not else-if, so one page can trigger
        /// several of them; after a recorded answer, WebPageLoad has already started the next
        /// navigation when the fill steps run.
        /// </summary>
        private void PrintAadharPanValue(string strPanValid, string strAadharValid)
        {
            strpagesource = webBrowser3.DocumentText;

            if (strpagesource.Contains("Your PAN is linked to Aadhaar Number"))
            {
                CntValidPA = 1;
                // The row being answered is intNextRow - 1 because the scan moved past it; e.g.
                // intNextRow 5 writes Remarks into row 4.
                intLastCheckedRow = intNextRow - 1;
                dtExcelsheet.Rows[intLastCheckedRow][2] = "Yes";
                // Sleep blocks the UI thread for one second before the next page request.
                Thread.Sleep(1000);
                WebPageLoad();
            }

            // Every one of these error texts is recorded as "No", so Remarks does not tell an
            // invalid PAN apart from an unlinked pair.
            if (strpagesource.Contains("Invalid PAN. Please retry") || strpagesource.Contains("Invalid PAN or Aadhaar Number") || strpagesource.Contains("Link Aadhaar request is not found for the given PAN and Aadhaar Number") || strpagesource.Contains("PAN does not exist.") || strpagesource.Contains("Authentication Failed.Following could be the reason"))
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
                // Stepping intNextRow back makes the next scan start at the same row, whose Remarks
                // is still empty, so the row is retried.
                intNextRow = intNextRow - 1;
                WebPageLoad();
            }

            if (strpagesource.Contains("Please enter PAN"))
            {
                Thread.Sleep(1000);
                // GetElementById returns null when the page has no element with that id, and
                // setting InnerText on it then throws inside the event handler; the same holds for
                // the Aadhaar box below.
                webBrowser3.Document.GetElementById("ViewAadhaarLinkStatus_panNo").InnerText = strPanValid;
            }

            strpagesource = webBrowser3.DocumentText;

            if (strpagesource.Contains("Please enter your Aadhaar Number"))
            {

                webBrowser3.Document.GetElementById("aadhaarNo").InnerText = strAadharValid;
                HtmlElement form = webBrowser3.Document.GetElementById("ViewAadhaarLinkStatus");

                if (form != null)
                {
                    // Submitting loads another page; if it arrives under the status page URL,
                    // CntValidPA is now above 1, so the handler passes the reply back here instead
                    // of scanning.
                    form.InvokeMember("submit");
                }
            }
        }

        /// <summary>
        /// Opens the exported workbook with the program associated with its type and enables Export
        /// again; a missing file only shows a message.
        /// </summary>
        private void OpenAadharPanCorrectionFile()
        {
            try
            {
                if (File.Exists(strFilePath))
                {
                    Process p = new Process();
                    p.StartInfo.FileName = strFilePath;
                    p.Start();

                    lblBasedOnExcel.Refresh();
                    lblBasedOnExcel.Text = "Exported Excel File Successfully!!";
                    lblBasedOnExcel.Refresh();
                    btnLowerRateExport.Enabled = true;
                    // Any exception is swallowed.
                }
                else
                {
                    MessageBox.Show("File Not Found", strProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Writes the table into an existing workbook rather than a new one: it opens
        /// ExcelFilePath, clears the first sheet from row 2 down, writes the column names to row 1
        /// and the data as one block from A2, and saves over the same path. A null or column-less
        /// table throws before Excel is started.
        /// </summary>
        public void ExportToExcel(System.Data.DataTable DataTable, string ExcelFilePath = null)
        {
            try
            {
                int iRowCnt, iColCnt;

                if (DataTable == null || (iColCnt = DataTable.Columns.Count) == 0)
                    throw new Exception("ExportToExcel: Null or empty input table!\n");

                Excel.Application oExcel;
                Excel.Workbook oBook;
                Excel.Worksheet oSheet;
                Excel.Range oRange = null;

                commonmodule.StoreExcelProcess();

                oExcel = new Excel.Application();

                commonmodule.GetExcelProcess();

                oBook = oExcel.Workbooks.Open(ExcelFilePath);

                oSheet = oBook.Sheets[1];

                // Rows up to 65536, the .xls sheet limit, and columns through CZ are cleared, so
                // rows left from an earlier, longer export do not remain below the new data.
                oRange = oSheet.Range["A2", "CZ65536"];

                oRange.Delete();

                // The header and the data rows, so 50 rows give "B1:B51". The "0" format keeps
                // 12-digit Aadhaar numbers from showing in scientific notation.
                oSheet.Range["B1:B" + (DataTable.Rows.Count + 1).ToString()].NumberFormat = "0";

                // column headings               
                object[] headings = new object[iColCnt];
                for (int i = 0; i < iColCnt; i++)

                    headings[i] = DataTable.Columns[i].ColumnName;
                // Row 1 is rewritten from the DataTable's column names, which were taken from the
                // sheet's own header row when it was read.
                Excel.Range heading = oSheet.get_Range(oSheet.Cells[1, 1], oSheet.Cells[1, iColCnt]);
                heading.Value2 = headings;
                heading.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightGray);
                heading.Font.Bold = true;

                // DataCells
                iRowCnt = DataTable.Rows.Count;
                // Filling one 2D array and assigning it in a single Range write makes one COM call
                // for all cells instead of one per cell.
                object[,] cells = new object[iRowCnt, iColCnt];

                for (int iRow = 0; iRow < iRowCnt; iRow++)
                {
                    for (int iCol = 0; iCol < iColCnt; iCol++)
                        cells[iRow, iCol] = DataTable.Rows[iRow][iCol];
                }

                oSheet.get_Range(oSheet.Cells[2, 1], oSheet.Cells[iRowCnt + 1, iColCnt]).Value2 = cells;

                // With alerts off, Excel does not ask before SaveAs overwrites the existing file.
                oExcel.DisplayAlerts = false;
                oSheet.SaveAs(ExcelFilePath);

                // Excel is ended through CommonModule after saving, and also in the catch block
                // before the error is rethrown.
                commonmodule.KillProcess();

                commonmodule.releaseObject(oSheet);
                commonmodule.releaseObject(oExcel);
            }
            catch (Exception ex)
            {
                commonmodule.KillProcess();
                throw ex;
            }
        }

        private void btnLogin_Click(object sender, EventArgs e)
        {
            
        }

        private void frmTRACES_Load(object sender, EventArgs e)
        {
            // Only the tab with exactly this text survives, shown first so that it stays shown. The
            // rename below must come after this loop, which runs over a copy of the pages since it
            // removes them.
            tabMain.SelectedTab = tblValidate197;
            foreach (TabPage tp in tabMain.TabPages.Cast<TabPage>().ToList())
            {
                if (tp.Text != "Validate 197 Certificate")
                {
                    tabMain.TabPages.Remove(tp);
                }
            }



            tblValidate197.Text = "PAN and Aadhar link verification";

            rdDeducteeCertificate.Text = "Based On Excel";
            rdDeducteeCertificate.Checked = true;
            lblBasedOnExcel.Text = "";
            lblDownloadTemplate.Visible = true;
            // Export, Bulk Verification and Display start disabled. They are enabled in turn by
            // choosing a file, a successful Display, and the end or break of verification.
            btnLowerRateExport.Enabled = false;
            btnBulkVerification.Enabled = false;
            btnDisplayRecords.Enabled = false;
        }

        /// <summary>
        /// Saves dtExcelsheet, Remarks included, into the workbook it was read from, then opens
        /// that file.
        /// </summary>
        private void btnLowerRateExport_Click(object sender, EventArgs e)
        {
            btnLowerRateExport.Enabled = false;

            lblReferTemplate.Refresh();
            lblReferTemplate.Visible = false;
            lblReferTemplate.Refresh();

            lblBasedOnExcel.Refresh();
            lblBasedOnExcel.Text = "Wait while export records in excel....";
            lblBasedOnExcel.Refresh();

            ExportToExcel(dtExcelsheet, strFilePath);

            lblBasedOnExcel.Refresh();
            lblBasedOnExcel.Text = "Export All Records In Excel Successfully";
            lblBasedOnExcel.Refresh();

            lblBasedOnExcel.Refresh();
            lblBasedOnExcel.Text = "Wait While Generating Excel File....";
            lblBasedOnExcel.Refresh();

            OpenAadharPanCorrectionFile();
        }

        /// <summary>
        /// Builds tab-separated text from a grid's header texts and cell values, saves it as
        /// PANVerifiedData.xls in the program folder and opens it. The row loop stops at RowCount -
        /// 1, which leaves out the last grid row; in a grid that allows added rows, that row is the
        /// empty new-row line.
        /// </summary>
        private void ToCsV(DataGridView dGV)
        {
            string stOutput = "";
            // Export titles:
            string sHeaders = "";

            for (int j = 0; j < dGV.Columns.Count; j++)
                sHeaders = sHeaders + Convert.ToString(dGV.Columns[j].HeaderText) + "\t";

            stOutput += sHeaders + "\r\n";
            // Export data.   
            for (int i = 0; i < dGV.RowCount - 1; i++)
            {
                string stLine = "";

                for (int j = 0; j < dGV.Rows[i].Cells.Count; j++)
                    stLine = stLine + Convert.ToString(dGV.Rows[i].Cells[j].Value) + "\t";

                stOutput += stLine + "\r\n";
            }

            Encoding encoding = Encoding.GetEncoding(1254);
            byte[] output = encoding.GetBytes(stOutput);
            string strVerifiedDataFile = Application.StartupPath + "/PANVerifiedData.xls";

            FileStream fs = new FileStream(strVerifiedDataFile, System.IO.FileMode.Create);
            BinaryWriter bw = new BinaryWriter(fs);
            bw.Write(output, 0, output.Length);
            bw.Flush();
            bw.Close();
            fs.Close();
            fs.Dispose();

            Process.Start(strVerifiedDataFile);
        }

        /// <summary>
        /// Picks the workbook path. Cancelling the dialog keeps whatever txtFile already held, so
        /// the check below passes when an earlier path is still there, and Display is enabled only
        /// when some path is present.
        /// </summary>
        private void btnOpen_Click(object sender, EventArgs e)
        {
            btnDisplayRecords.Enabled = false;

            OpenFileDialog file = new OpenFileDialog();
            // Only .xls is offered, which matches the Jet branch of ReadExcelToDataTable.
            file.Filter = "Execl File(*.xls)|*.xls";
            file.Title = "Please select an Excel file...";
            if (file.ShowDialog() == DialogResult.OK)
            {
                strExcelFileName = file.FileName;
                txtFile.Text = strExcelFileName;

                if (string.IsNullOrEmpty(strExcelFileName))
                {
                    MessageBox.Show("Please select an Excel file for proceed with Aadhar pan validate..!", strProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }
            }

            if (string.IsNullOrEmpty(txtFile.Text))
            {
                MessageBox.Show("Please select an Excel file for proceed with Aadhar pan validate..!", strProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                txtFile.Enabled = true;
                btnOpen.Enabled = true;
                lblReferTemplate.Refresh();
                lblReferTemplate.Visible = true;
                lblReferTemplate.Refresh();
            }
            else
            {
                lblBasedOnExcel.Refresh();
                lblBasedOnExcel.Text = "Please click on 'Display'";
                lblBasedOnExcel.Refresh();
                btnDisplayRecords.Enabled = true;
                MessageBox.Show("Please Click On 'Display'", strProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Reads columns A to C of the sheet named ExportP into a new table. With HDR=NO the header
        /// row comes back as data: its values become the column names, and it is also added as the
        /// first row, which is deleted at the end. IMEX=1 reads mixed-type columns as text. PAN and
        /// Aadhar form the primary key, so a repeated pair throws a constraint error that the catch
        /// reports.
        /// </summary>
        private System.Data.DataTable ReadExcelToDataTable(string excelPath)
        {
            lblBasedOnExcel.Text = "Read Excel File";
            OleDbConnection oconn = null;
            try
            {  
                string connectionString = null;
                // The comparison is case-sensitive: ".XLS" or any other extension leaves the
                // connection string null, and Open throws.
                string extension = Path.GetExtension(excelPath);
                string query = string.Empty;
                var sheetnames = new List<string>();
                sheetnames.Add("ExportP");

                if (extension == ".xls")
                {
                    connectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + excelPath + ";" +
                              "Extended Properties='Excel 8.0;HDR=NO;IMEX=1'";
                }
                else if (extension == ".xlsx")
                {
                    connectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + excelPath + ";" +
                              "Extended Properties='Excel 12.0 Xml;HDR=NO;IMEX=1'";
                }

                oconn = new OleDbConnection(connectionString);
                oconn.ConnectionString = connectionString;
                oconn.Open();

                // For sheet ExportP this gives SELECT * FROM [ExportP$A:C].
                query = string.Format("SELECT * FROM [{0}${1}:{2}]", sheetnames[0], "A", "C");

                OleDbCommand cmd = new OleDbCommand(query, oconn);
                // CommandTimeout is in seconds.
                cmd.CommandTimeout = 600000;
                // This sleep and the one below block the UI thread for four seconds in total.
                Thread.Sleep(2000);
                OleDbDataReader dr = cmd.ExecuteReader();

                int fields = dr.FieldCount;

                System.Data.DataTable dt = new System.Data.DataTable();
                string[] rowValues = new string[fields];

                Thread.Sleep(2000);

                while (dr.Read())
                {
                    // Clearing sets every slot to null, so a cell whose read throws stays null
                    // instead of keeping the previous row's value.
                    Array.Clear(rowValues, 0, rowValues.Length);

                    int i = 0;
                    while (i < fields)
                    {
                        try
                        {
                            rowValues[i] = dr.GetValue(i).ToString().Trim();
                        }
                        catch (Exception)
                        {
                        }
                        i++;
                    }
                    // Only the first row read takes this branch and turns its values into column
                    // names, e.g. "PAN", "Aadhar", "Remarks" from the template.
                    if (dt.Columns.Count == 0)
                    {
                        for (int j = 0; j < rowValues.Count(); j++)
                        {
                            dt.Columns.Add(rowValues[j].ToString());
                        }
                        dt.PrimaryKey = new DataColumn[] { dt.Columns["Pan"], dt.Columns["Aadhar"] };
                    }

                    // Rows with an empty first cell are skipped, so blank lines in the sheet do
                    // not become records.
                    if (rowValues[0] != "")
                    {
                        if (rowValues.Count() == 3)
                        {
                            // Any ".00" is stripped from the Aadhaar text, e.g. "123456789012.00"
                            // becomes "123456789012".
                            dt.Rows.Add(rowValues[0], rowValues[1].Replace(".00", string.Empty), rowValues[2]);
                        }
                    }
                }
                // Row 0 is the header row that the loop added; Delete removes a row in the Added
                // state outright. If the sheet returned no rows, this index throws and the generic
                // message below is shown.
                dt.Rows[0].Delete();

                oconn.Close();
                return dt;
            }
            catch (Exception ex)
            {
                // Duplicates are recognised by the exception text; any other error gets the
                // template hint. Both paths rethrow to the caller, which re-enables the file
                // controls.
                if (ex.ToString().Contains("Column 'PAN, Aadhar' is constrained to be unique"))
                {
                    MessageBox.Show(ex.Message, strProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    MessageBox.Show("Kindly check in excel file having duplicate Pan and Aadhar.", strProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                else
                {
                    MessageBox.Show("Kindly select proper excel file\nOr refer template file(Download Template)", strProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                 throw ex;
            }
            finally
            {
                // The workbook is let go on the error path too.
                if (oconn != null)
                    oconn.Close();
            }
        }

        /// <summary>
        /// Starts verification: it shows the wait label, disables itself and, if online, calls
        /// WebPageLoad; the rest runs in webBrowser3_DocumentCompleted as each page loads. Only a
        /// later Display enables this button again.
        /// </summary>
        private void btnBulkVerification_Click(object sender, EventArgs e)
        {
            lblBasedOnExcel.Refresh();
            lblBasedOnExcel.Text = "Verifying Internet Connection...";
            lblBasedOnExcel.Refresh();

            lblPlsWait.Refresh();
            lblPlsWait.Visible = true;
            lblPlsWait.Refresh();

            btnBulkVerification.Enabled = false;

            if (!CheckForInternetConnection())
            {
                MessageForBreaKInInternetConnection();
                return;
            }
            else
                WebPageLoad();
        }

        private void lblDownloadTemplate_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            DownLoadTemplate();
        }

        /// <summary>
        /// Builds the three-column template, saves it as LinkPanAadharStatus.xls in the program
        /// folder with sheet ExportP, and opens it. Any failure is wrapped in a new exception that
        /// carries the original message.
        /// </summary>
        public void DownLoadTemplate()
        {
            try
            {
                System.Data.DataTable table = GetTemplateDataTable();
                // GetTemplateDataTable must run first because it fills colorColumnName, which is
                // passed here.
                if (ExportDataTableToExcel(table, Application.StartupPath + "\\LinkPanAadharStatus.xls", "LinkPanAadharStatus.xls", colorColumnName))
                {
                    MessageBox.Show(string.Format(Properties.Resources.Culture?.ToString() + "\nDownload Path: \n" + Application.StartupPath + "\n\\LinkPanAadharStatus.xls", "Employee Master"), strProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    System.Diagnostics.Process.Start(Application.StartupPath + "\\LinkPanAadharStatus.xls");
                }
            }
            catch (Exception ex)
            {
                throw new Exception("excel file could not be saved! check filePath" + ex.Message);
            }
        }

        /// <summary>
        /// Template DataTable with PAN, Aadhar and Remarks columns
        /// </summary>
        /// <returns></returns>
        private System.Data.DataTable GetTemplateDataTable()
        {
            System.Data.DataTable dt = new System.Data.DataTable("Table");

            // Declare DataColumn variable.
            DataColumn column;

            // Create new DataColumn, set DataType, ColumnName and add to DataTable.    
            column = new DataColumn("PAN", Type.GetType("System.String"));
            dt.Columns.Add(column);

            // Create second column.
            column = new DataColumn("Aadhar", Type.GetType("System.Int64"));
            dt.Columns.Add(column);

            // Create third column.
            column = new DataColumn("Remarks", Type.GetType("System.String"));
            dt.Columns.Add(column);

            // One empty row is added; ExportDataTableToExcel skips empty values, so the saved
            // template has only its header row filled.
            dt.Rows.Add();

            // All three headers are listed, so all three are written in red.
            colorColumnName = new List<string>()
            {
                "PAN",
                "Aadhar",
                "Remarks"
             };

            return dt;
        }

        /// <summary>
        /// Header names to print in red, filled by GetTemplateDataTable.
        /// </summary>
        List<string> colorColumnName = new List<string>();

        /// <summary>
        /// Creates a new workbook through Excel interop, writes headers in row 1 and data from row
        /// 2, saves it to Path (deleting any existing file first) and reports whether the save
        /// succeeded.
        /// </summary>
        private bool ExportDataTableToExcel(System.Data.DataTable dt, string Path,string filename, List<string> colorColumnName)
        {
            try
            {              
              
                Excel.Application excel = new Excel.Application();
                excel.Workbooks.Add();

                Excel._Worksheet workSheet = excel.ActiveSheet;
                // The sheet that ReadExcelToDataTable reads.
                workSheet.Name = "ExportP";

                for (int i = 0; i < dt.Columns.Count; i++)
                {
                    workSheet.Cells[1, i + 1] = dt.Columns[i].ColumnName;
                    // AutoFit runs over every column of the sheet on each pass of this loop.
                    workSheet.Cells.EntireColumn.AutoFit();

                    if (colorColumnName.Contains(dt.Columns[i].ColumnName))
                    {
                        workSheet.Cells[1, i + 1].font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red);
                    }

                    workSheet.Cells[1, i + 1].EntireRow.Font.Bold = true;
                }

                for (int i = 0; i < dt.Rows.Count; i++)
                {
                    for (int j = 0; j < dt.Columns.Count; j++)
                    {
                        // Empty values leave the cell blank. Only DateTime, Decimal, Int32 and
                        // Double columns are written as typed values; any other type, the Int64
                        // Aadhar column included, is written with a leading apostrophe so that
                        // Excel keeps it as text.
                        if (!string.IsNullOrEmpty(dt.Rows[i][j].ToString()))
                        {
                            if (dt.Columns[j].DataType.ToString() == "System.DateTime")
                                workSheet.Cells[i + 2, j + 1] = Convert.ToDateTime(dt.Rows[i][j].ToString());
                            else if (dt.Columns[j].DataType.ToString() == "System.Decimal")
                                workSheet.Cells[i + 2, j + 1] = Convert.ToDecimal(dt.Rows[i][j].ToString());
                            else if (dt.Columns[j].DataType.ToString() == "System.Int32")
                                workSheet.Cells[i + 2, j + 1] = dt.Rows[i][j].ToString() == "" ? 0 : Convert.ToInt32(dt.Rows[i][j].ToString());
                            else if (dt.Columns[j].DataType.ToString() == "System.Double")
                                workSheet.Cells[i + 2, j + 1] = dt.Rows[i][j].ToString() == "" ? 0 : Convert.ToDouble(dt.Rows[i][j].ToString());
                            else
                                workSheet.Cells[i + 2, j + 1] = "'" + dt.Rows[i][j].ToString();
                        }
                    }
                }

                if (File.Exists(Path))
                    File.Delete(Path);

                workSheet.SaveAs(Path);
                excel.Visible = true;

                // After SaveAs, this instance's window title shows the file name, so the match
                // ends the Excel started here; DownLoadTemplate then opens the saved file afresh.
                KillSpecificExcelFileProcess(filename);

                Marshal.ReleaseComObject(workSheet);

                return true;
            }
            catch (Exception ex)
            {
                // A message starting with "Cannot access" is taken to mean that the file is open
                // elsewhere.
                if (ex.Message.StartsWith("Cannot access"))
                    MessageBox.Show("Please close the Excel file:- " + filename);
                else
                {
                    // if file save successfully then
                    if (ex.Message == "Exception from HRESULT: 0x800A03EC") return true;

                    if (ex.GetType().FullName.Equals("System.IO.IOException"))
                        MessageBox.Show(ex.Message);
                    else
                        MessageBox.Show("Excel file could not be saved! check filePath", "SalTds");
                    
                }
                return false;
            }
        }

        /// <summary>
        /// Kill process of specific excel file.
        /// </summary>
        /// <param name="excelFileName"></param>
        private void KillSpecificExcelFileProcess(string excelFileName)
        {
            // Titles are matched across all Excel processes, so any Excel window showing this
            // name, including one the user opened, is ended without saving.
            var processes = from p in Process.GetProcessesByName("EXCEL")
                            select p;

            foreach (var process in processes)
            {
                if (process.MainWindowTitle.Contains(excelFileName))
                    process.Kill();
            }
        }

        /// <summary>
        /// Loads strFilePath into dtExcelsheet and binds it to the grid. File controls are locked
        /// while loading; they are unlocked again only on failure, so after a successful Display
        /// they stay locked.
        /// </summary>
        private void btnDisplayRecords_Click(object sender, EventArgs e)
        {
            btnDisplayRecords.Enabled = false;

            lblReferTemplate.Refresh();
            lblReferTemplate.Visible = false;
            lblReferTemplate.Refresh();

            txtFile.Enabled = false;
            btnOpen.Enabled = false;
            btnBulkVerification.Enabled = false;

            lblDownloadTemplate.Refresh();
            lblDownloadTemplate.Visible = false;
            lblDownloadTemplate.Refresh();

            lblPlsWait.Refresh();
            lblPlsWait.Visible = true;
            lblPlsWait.Refresh();

            lblBasedOnExcel.Refresh();
            lblBasedOnExcel.Visible = true;
            lblBasedOnExcel.Refresh();

            lblBasedOnExcel.Refresh();
            lblBasedOnExcel.Text = "Wait while displaying Records...";
            lblBasedOnExcel.Refresh();

            strFilePath = txtFile.Text;
            try
            {
                dtExcelsheet = ReadExcelToDataTable(strFilePath);
            }
            catch
            {
                // ReadExcelToDataTable has shown its message; the file can be chosen again.
                txtFile.Enabled = true;
                btnOpen.Enabled = true;
                btnDisplayRecords.Enabled = true;
                lblDownloadTemplate.Visible = true;
                lblPlsWait.Visible = false;
                return;
            }

            // Because the grid is bound to this same table object, Remarks written by
            // PrintAadharPanValue appear without rebinding.
            dtGridCertificate.DataSource = dtExcelsheet;

            lblBasedOnExcel.Refresh();
            lblBasedOnExcel.Text = "Please Click on 'Bulk Verfication'";
            lblBasedOnExcel.Refresh();

            lblPlsWait.Refresh();
            lblPlsWait.Visible = false;
            lblPlsWait.Refresh();

            // Bulk Verification is enabled only here, once rows are loaded.
            btnBulkVerification.Enabled = true;
            btnDisplayRecords.Enabled = false;
            MessageBox.Show("Please Click On 'Bulk Verification'", strProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

    }
}
