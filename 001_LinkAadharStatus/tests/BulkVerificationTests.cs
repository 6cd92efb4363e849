/*
 * Runs bulk verification end to end against a portal process, or against no portal at all. Each
 * test points WebRequest.DefaultWebProxy either at Portal.exe started on a free loopback port, or
 * at a free port nothing listens on. The browser engine's fetches then reach the portal or fail.
 * Verify opens a workbook, displays it and starts verification, then pumps the message loop until
 * Export is enabled. The tests then check the Remarks column in the table and in the saved sheet,
 * and the message texts MainWindow collected.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace LinkAadharStatus.Tests
{
    /// <summary>
    /// Bulk Verification through the browser engine stand-in and the portal stand-in, which the
    /// program reaches as its proxy (set for this process only).
    /// </summary>
    public class BulkVerificationTests : IDisposable
    {
        /// <summary>
        /// Read when the object is built so Dispose can put back the process-wide default after a
        /// test replaces it; xUnit builds a new instance for each test, and MainWindow.cs turns off
        /// parallel runs, so tests never share this global at once.
        /// </summary>
        private readonly IWebProxy proxy = WebRequest.DefaultWebProxy;
        private Process portal;

        public BulkVerificationTests()
        {
            // Set for the whole process before any MainWindow builds its WebBrowser control, so
            // that control gets the webkit engine.
            Environment.SetEnvironmentVariable("MONO_BROWSER_ENGINE", "webkit");
        }

        public void Dispose()
        {
            WebRequest.DefaultWebProxy = proxy;
            // Only the first test starts a portal; in the second it stays null and nothing is
            // killed.
            if (portal != null && !portal.HasExited)
                portal.Kill();
        }

        /// <summary>
        /// Port 0 makes the OS pick an unused loopback port; the listener is stopped at once, so
        /// the port is left with nothing listening on it, which the lost-connection test relies on.
        /// </summary>
        private static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        private void StartPortal()
        {
            int port = FreePort();
            portal = Process.Start(new ProcessStartInfo("mono", "Portal.exe " + port)
            {
                WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory,
                UseShellExecute = false,
                RedirectStandardOutput = true,
            });
            // Blocks until the portal writes its first line, so no request goes out before the
            // process has got that far.
            portal.StandardOutput.ReadLine();
            // From here every request that takes the default proxy, including the engine's
            // fetches, which copy this property, goes to the portal.
            WebRequest.DefaultWebProxy = new WebProxy("127.0.0.1", port);
        }

        /// <summary>Opens and displays the workbook, then verifies it until Export is enabled.</summary>
        private static void Verify(MainWindow window, string file)
        {
            window.Open(file);
            window.Click("btnDisplayRecords");
            window.Click("btnBulkVerification");
            var clock = Stopwatch.StartNew();
            // Export becoming enabled is the sign that verification has ended, whether it finished
            // or stopped; DoEvents lets the engine's posted load callbacks run on this thread, and
            // after 90 seconds the loop gives up and the asserts below fail.
            while (!window.Control<Button>("btnLowerRateExport").Enabled && clock.Elapsed < TimeSpan.FromSeconds(90))
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
        }

        [Fact]
        public void VerifiesEveryEmptyRemarkThenExportsAndResumes()
        {
            StartPortal();
            // The second row already has "Checked" and must keep it, while the three empty Remarks
            // get the portal's answer; the third Aadhar is a numeric cell.
            string file = DisplayTests.Workbook("BulkVerification", "ExportP",
                new object[] { "ABCDE1234F", "123456789012" },
                new object[] { "LMNOP4321Z", "345678901234", "Checked" },
                new object[] { "PQRST6789K", 111122223333L },
                new object[] { "ZZZZZ9999Z", "123412341234" });
            using (var window = new MainWindow())
            {
                Verify(window, file);

                var table = (DataTable)window.Field("dtExcelsheet");
                // Column 2 is Remarks, in workbook order: Yes, Checked, No, No.
                Assert.Equal(new[] { "Yes", "Checked", "No", "No" }, table.Rows.Cast<DataRow>().Select(row => row[2]));
                Assert.Contains("Aadhar Pan Validate Successfully.", window.Messages);
                Assert.Equal("Please Click On 'Export'", window.Messages.Last());

                window.Click("btnLowerRateExport");
            }
            // Export writes back into the opened file, so the same four remarks must appear in
            // rows 1 to 4 of its first sheet.
            var sheet = MainWindowTests.Read(file).GetSheetAt(0);
            Assert.Equal(new[] { "Yes", "Checked", "No", "No" }, Enumerable.Range(1, 4).Select(row => sheet.GetRow(row).GetCell(2).StringCellValue));

            // A second window over the saved file finds every Remarks filled and must report the
            // already-validated message.
            using (var window = new MainWindow())
            {
                Verify(window, file);
                Assert.Contains("Aadhar Pan Already Validated Successfully.", window.Messages);
            }
        }

        [Fact]
        public void LostConnectionStopsAndOffersExport()
        {
            // With nothing listening on this port, every proxied request fails to connect.
            WebRequest.DefaultWebProxy = new WebProxy("127.0.0.1", FreePort());
            string file = DisplayTests.Workbook("LostConnection", "ExportP", new object[] { "ABCDE1234F", "123456789012" });
            using (var window = new MainWindow())
            {
                Verify(window, file);

                // A failed fetch must end the run with this text and still enable Export.
                Assert.Equal("Please check your internet connection", window.Messages.Last());
                Assert.True(window.Control<Button>("btnLowerRateExport").Enabled);
            }
        }
    }
}
