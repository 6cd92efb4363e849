// Stand-in for the browser engine behind Mono's System.Windows.Forms.WebBrowser control (Mono
// ships no working engine). Mono's Mono.WebBrowser.Manager loads the assembly "mono-webkit" and
// creates Mono.WebKit.WebBrowser when MONO_BROWSER_ENGINE=webkit. This plain engine does what
// LinkAadharStatus's webBrowser3 needs: Navigate, DocumentCompleted, DocumentText,
// GetElementById(...).InnerText = ..., InvokeMember("submit"). It fetches pages through
// WebRequest.DefaultWebProxy (http_proxy) and keeps them as HTML (parsed by HtmlAgilityPack);
// no scripts, no rendering. Members that nothing calls throw NotSupportedException.
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using Mono.WebBrowser;
using Mono.WebBrowser.DOM;

namespace Mono.WebKit
{
    public class WebBrowser : IWebBrowser
    {
        Document document;
        readonly Navigation navigation;
        int loadNumber;
        bool initialized;

        public WebBrowser()
        {
            navigation = new Navigation(this);
        }

        // Fetches the address on a worker thread; the events and the new document reach the UI
        // thread through its SynchronizationContext, later than the call that asked for them.
        // A later load supersedes one still under way.
        internal void Load(string url, string method, string body)
        {
            SynchronizationContext ui = SynchronizationContext.Current ?? new SynchronizationContext();
            int number = Interlocked.Increment(ref loadNumber);

            ui.Post(_ =>
            {
                var started = new LoadStartedEventArgs(url, "");
                LoadStarted?.Invoke(this, started);
                if (started.Cancel)
                    return;

                ThreadPool.QueueUserWorkItem(__ =>
                {
                    string html = Fetch(url, method, body);
                    ui.Post(___ =>
                    {
                        if (number != loadNumber)
                            return;
                        document = new Document(this, url, html);
                        LoadCommited?.Invoke(this, new LoadCommitedEventArgs(url));
                        LoadFinished?.Invoke(this, new LoadFinishedEventArgs(url));
                    }, null);
                });
            }, null);
        }

        // Through the proxy an https address is asked for over plain http.
        static string Fetch(string url, string method, string body)
        {
            try
            {
                var address = new UriBuilder(url);
                if (address.Scheme == Uri.UriSchemeHttps)
                {
                    address.Scheme = Uri.UriSchemeHttp;
                    if (address.Port == 443)
                        address.Port = -1;
                }

                var request = (HttpWebRequest)WebRequest.Create(address.Uri);
                request.Proxy = WebRequest.DefaultWebProxy;
                request.Method = method;
                if (body != null)
                {
                    byte[] bytes = Encoding.ASCII.GetBytes(body);
                    request.ContentType = "application/x-www-form-urlencoded";
                    request.ContentLength = bytes.Length;
                    using (Stream stream = request.GetRequestStream())
                        stream.Write(bytes, 0, bytes.Length);
                }

                using (WebResponse response = request.GetResponse())
                    return ReadText(response);
            }
            catch (WebException e) when (e.Response != null)
            {
                // An error status still has a page to show.
                using (e.Response)
                    return ReadText(e.Response);
            }
            catch (System.Exception e)
            {
                return "<html><body><p>The page " + WebUtility.HtmlEncode(url) + " could not be loaded: "
                    + WebUtility.HtmlEncode(e.Message) + "</p></body></html>";
            }
        }

        static string ReadText(WebResponse response)
        {
            using (var reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
                return reader.ReadToEnd();
        }

        // Called by System.Windows.Forms.WebBrowserBase's constructor; false would disable it.
        public bool Load(IntPtr handle, int width, int height)
        {
            initialized = true;
            return true;
        }

        public bool Initialized => initialized;
        public IDocument Document => document;
        public INavigation Navigation => navigation;
        public bool Offline { get; set; }

        // Window management that the control forwards; nothing is drawn, so nothing to do.
        public void Shutdown() { }
        public void FocusIn(FocusOption focus) { }
        public void FocusOut() { }
        public void Activate() { }
        public void Deactivate() { }
        public void Resize(int width, int height) { }

        public IWindow Window => throw new NotSupportedException();
        public void Render(byte[] data) => throw new NotSupportedException();
        public void Render(string html) => throw new NotSupportedException();
        public void Render(string html, string uri, string contentType) => throw new NotSupportedException();
        public void ExecuteScript(string script) => throw new NotSupportedException();

        public event LoadStartedEventHandler LoadStarted;
        public event LoadCommitedEventHandler LoadCommited;
        public event LoadFinishedEventHandler LoadFinished;

        // Events the control subscribes to but that this engine never raises.
        public event NodeEventHandler KeyDown { add { } remove { } }
        public event NodeEventHandler KeyPress { add { } remove { } }
        public event NodeEventHandler KeyUp { add { } remove { } }
        public event NodeEventHandler MouseClick { add { } remove { } }
        public event NodeEventHandler MouseDoubleClick { add { } remove { } }
        public event NodeEventHandler MouseDown { add { } remove { } }
        public event NodeEventHandler MouseEnter { add { } remove { } }
        public event NodeEventHandler MouseLeave { add { } remove { } }
        public event NodeEventHandler MouseMove { add { } remove { } }
        public event NodeEventHandler MouseUp { add { } remove { } }
        public event EventHandler Focus { add { } remove { } }
        public event CreateNewWindowEventHandler CreateNewWindow { add { } remove { } }
        public event AlertEventHandler Alert { add { } remove { } }
        public event ProgressChangedEventHandler ProgressChanged { add { } remove { } }
        public event StatusChangedEventHandler StatusChanged { add { } remove { } }
        public event SecurityChangedEventHandler SecurityChanged { add { } remove { } }
        public event ContextMenuEventHandler ContextMenuShown { add { } remove { } }
        public event NavigationRequestedEventHandler NavigationRequested { add { } remove { } }
    }

    class Navigation : INavigation
    {
        readonly WebBrowser browser;

        public Navigation(WebBrowser browser)
        {
            this.browser = browser;
        }

        // WebBrowser.Navigate(string) and Navigate(Uri) come here.
        public void Go(string url) => browser.Load(url, "GET", null);

        // Mono's Control calls WebBrowser.Refresh, which lands here, whenever the control is
        // hidden or its form is disabled or enabled (as around every MessageBox): a repaint for
        // Mono, a reload for an engine. The program never reloads, and a reload would raise
        // DocumentCompleted again in the middle of its loop, so nothing is done.
        public void Reload(ReloadOption option) { }

        public void Go(string url, LoadFlags flags) => throw new NotSupportedException();
        public bool CanGoBack => throw new NotSupportedException();
        public bool CanGoForward => throw new NotSupportedException();
        public int HistoryCount => throw new NotSupportedException();
        public bool Back() => throw new NotSupportedException();
        public bool Forward() => throw new NotSupportedException();
        public void Home() => throw new NotSupportedException();
        public void Reload() => throw new NotSupportedException();
        public void Stop() => throw new NotSupportedException();
        public void Go(int index) => throw new NotSupportedException();
        public void Go(int index, bool relative) => throw new NotSupportedException();
    }
}
