/*
 * Shared helpers for an Excel automation run: tracking, finding and killing the Excel process that
 * the run starts, releasing COM objects, checking whether a file can be opened, turning column
 * numbers into letter names, formatting eight-digit dates and appending log lines. The process
 * methods work as a sequence: StoreExcelProcess records the Excel process ids already running,
 * GetExcelProcess then picks the first id not in that record, and KillProcess ends the process
 * with that id. aryExcel and the static strProcessID carry state between those calls, so the
 * snapshot must be taken before Excel is started. Errors in the process and COM methods are caught
 * and ignored.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Collections;
using System.Diagnostics;

namespace LinkAadharStatus
{
    public class CommonModule
    {
        /// <summary>
        /// Ids of the Excel processes that were running when StoreExcelProcess last ran; it is
        /// cleared before each snapshot.
        /// </summary>
        public ArrayList aryExcel = new ArrayList();
        
        /// <summary>
        /// Static, so one id is shared by every instance; it keeps its old value when
        /// GetExcelProcess finds no new process.
        /// </summary>
        public static string strProcessID;

        //To store existing excel process
        public void StoreExcelProcess()
        {
            Process[] oArryProcess = null;
            aryExcel.Clear();
            try
            {
                // The name is matched without the ".exe" extension; an empty array leaves the
                // snapshot empty.
                oArryProcess = Process.GetProcessesByName("Excel");

                foreach (Process oProcess in oArryProcess)
                {
                    aryExcel.Add(oProcess.Id);
                }
            }
            catch (Exception ex)
            {
                
            }
        }

        //To get process id of new object
        public void GetExcelProcess()
        {
            Process[] oArryProcess = null;
            try
            {
                oArryProcess = Process.GetProcessesByName("Excel");

                foreach (Process oProcess in oArryProcess)
                {
                    // The first running Excel id missing from the snapshot is taken as the new
                    // one; later new ids are ignored.
                    if (!aryExcel.Contains(oProcess.Id))
                    {
                        strProcessID = oProcess.Id.ToString();
                        return;
                    }
                }
            }
            catch (Exception ex)
            {
                
            }
        }

        //To kill process of new object
        public void KillProcess()
        {
            Process[] oArryProcess = null;
            try
            {
                oArryProcess = Process.GetProcessesByName("Excel");

                foreach (Process oProcess in oArryProcess)
                {
                    // Ids are compared as strings because strProcessID stores the id as text;
                    // while it is null nothing matches and nothing is killed.
                    if (strProcessID == oProcess.Id.ToString())
                    {
                        oProcess.Kill();
                        return;
                    }
                }
            }
            catch (Exception ex)
            {
                
            }
        }
        //Release unused COM objects
        public void releaseObject(object obj)
        {
            try
            {
                System.Runtime.InteropServices.Marshal.ReleaseComObject(obj);
                obj = null;
            }
            catch (Exception ex)
            {
                obj = null;

            }
            finally
            {
                // Runs whether or not the release threw, forcing a full collection on every call.
                GC.Collect();
            }
        }

        //To Validate whether file is open or not
        public bool FileInUse(string path)
        {
            FileStream oFileStream = null;
            try
            {
                // FileMode.Open with no access argument asks for read and write, so another
                // process holding the file makes this throw.
                oFileStream = new System.IO.FileStream(path, System.IO.FileMode.Open);
                if (!oFileStream.CanWrite)
                {
                    oFileStream.Close();
                    return (true);
                }
                else
                {
                    oFileStream.Close();
                    return false;
                }
            }
            catch (IOException ex)
            {
                //File is unavailable because it is:
                //still being written to
                //or being processed by another thread
                //or does not exist (has already been processed)

                return (true);
            }
        }

        //Convert numeric reference to alphanumeric column name reference
        public string getColumnName(double dblcolumnindex)
        {
            int intremainder = 0;
            int intquotient = 0;
            int intindex;

            // The double is parsed through its text, so 28.0 gives 28.
            int.TryParse(dblcolumnindex.ToString(), out intindex);          
            // Past "ZZ" (702) the name is the name of the leading part and one more letter.
            if (intindex > 702)
                return getColumnName(Math.Truncate((dblcolumnindex - 1) / 26)) + getColumnName((intindex - 1) % 26 + 1);
            double dblvalue;
            string strfirstcolumn=null;
            string strsecondcolumn = null ;


            // For 28: quotient 1 and remainder 2 give "A" and "B", so "AB".
            dblvalue = Math.Truncate(dblcolumnindex / 26);
            int.TryParse(dblvalue.ToString(), out intquotient);
           
            intremainder = intindex % 26;
            
            if (intquotient > 0)
            {
                strfirstcolumn = ((char)(intquotient + 'A' - 1)).ToString();
            }
            else
            {
                strfirstcolumn = "";
            }

            if (intremainder > 0)
            {
                strsecondcolumn = ((char)(intremainder + 'A' - 1)).ToString();
            }
            else
            {
                strsecondcolumn = "";

            }

            // A multiple of 26 ends in "Z" and borrows one from the quotient: 52 gives quotient 2,
            // so "A" then "Z", making "AZ"; 26 gives just "Z".
            if ((intquotient > 0) && (intremainder == 0))
            {
                strsecondcolumn = ((char)('A' + 26 - 1)).ToString();
                strfirstcolumn = "";

                if (intquotient > 1)
                {
                    strfirstcolumn = ((char)(intquotient - 1 + 'A' - 1)).ToString();
                }

            }


            return (strfirstcolumn + strsecondcolumn);
        }

        //To Convert date from DDMMYYYY format to DD/MM/YYYY format
        public string GetDateWithSeparator(string strValue)
        {
            string strFirstPart;
            string strSecondPart;
            string strThirdPart;
            string strCalendarDate="";

            // "25122020" becomes "25/12/2020"; any other length returns an empty string, and a
            // null argument throws.
            if (strValue.Length == 8)
            {
                strFirstPart = strValue.Substring(0, 2);
                strSecondPart = strValue.Substring(2, 2);
                strThirdPart = strValue.Substring(4, 4);
                strCalendarDate = strFirstPart + "/" + strSecondPart + "/" + strThirdPart;
            }
            return strCalendarDate;
        }

        //To Write log file data
        public void GenerateLog(string strLogFileName , string strData)
        {
            // The true flag appends to the file and creates it if it does not exist; each call
            // opens and closes the file again.
            StreamWriter oStreamWriter = new StreamWriter(strLogFileName, true);
            oStreamWriter.WriteLine(strData);           
            oStreamWriter.Flush();
            oStreamWriter.Close();
        }
    }

}
