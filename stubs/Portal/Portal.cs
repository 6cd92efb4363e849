// Stand-in for the income-tax e-filing portal's page ViewAadhaarLinkStatus.html and for
// http://google.com/generate_204, which LinkAadharStatus (frmTRACES) uses as its connection
// check. It is a small HTTP proxy on 127.0.0.1: the program reaches it through http_proxy
// (Mono's WebClient follows it, and so does the mono-webkit engine stand-in, which asks for
// https addresses over plain http). Answers come from registry.txt beside this program.
//
// Usage: mono Portal.exe PORT
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace Portal
{
    /// <summary>
    /// Serves each accepted connection on its own background thread, reading one proxy-style
    /// request and writing one answer before closing the connection. Unlike a real HTTP proxy, it
    /// forwards nothing: it answers only the connection check and the status page's address, and
    /// any other address gets 404. Unlike the live portal, its answers come from a fixed
    /// PAN-to-Aadhaar table in registry.txt, which is read once at start, so edits to that file
    /// show only after a restart.
    /// </summary>
    static class Program
    {
        const string StatusHost = "www1.incometaxindiaefiling.gov.in";
        const string StatusPath = "/e-FilingGS/Services/ViewAadhaarLinkStatus.html";

        static Dictionary<string, string> registry;

        static int Main(string[] args)
        {
            int port;
            if (args.Length != 1 || !int.TryParse(args[0], out port))
            {
                Console.Error.WriteLine("usage: Portal.exe PORT");
                return 2;
            }

            registry = ReadRegistry(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "registry.txt"));

            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("Portal stand-in listening on 127.0.0.1:" + port);

            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                new Thread(() => Serve(client)) { IsBackground = true }.Start();
            }
        }

        // Lines "PAN=Aadhaar"; an empty Aadhaar means the PAN exists but is linked to none.
        static Dictionary<string, string> ReadRegistry(string path)
        {
            var result = new Dictionary<string, string>();
            foreach (string raw in File.ReadAllLines(path))
            {
                string line = raw.Trim();
                if (line == "" || line.StartsWith("#"))
                    continue;
                int eq = line.IndexOf('=');
                string pan = (eq < 0 ? line : line.Substring(0, eq)).Trim().ToUpperInvariant();
                string aadhaar = eq < 0 ? "" : line.Substring(eq + 1).Trim();
                result[pan] = aadhaar;
            }
            return result;
        }

        static void Serve(TcpClient client)
        {
            using (client)
            using (NetworkStream stream = client.GetStream())
            {
                // Request line and headers, up to the empty line.
                string requestLine = ReadLine(stream);
                if (string.IsNullOrEmpty(requestLine))
                    return;
                // Only Content-Length sizes the body here, unlike an HTTP/1.1 server, which also
                // takes chunked bodies; a chunked form arrives empty and is answered as an invalid
                // PAN.
                int contentLength = 0;
                string header;
                while ((header = ReadLine(stream)) != null && header != "")
                {
                    int colon = header.IndexOf(':');
                    if (colon > 0 && header.Substring(0, colon).Trim().Equals("Content-Length", StringComparison.OrdinalIgnoreCase))
                        contentLength = int.Parse(header.Substring(colon + 1).Trim());
                }

                byte[] body = new byte[contentLength];
                int read = 0;
                while (read < contentLength)
                {
                    int n = stream.Read(body, read, contentLength - read);
                    if (n <= 0)
                        break;
                    read += n;
                }

                string[] parts = requestLine.Split(' ');
                string method = parts[0];
                Uri target;
                if (parts.Length < 3 || !Uri.TryCreate(parts[1], UriKind.Absolute, out target))
                {
                    Respond(stream, "400 Bad Request", "text/plain", "Expected a proxy request: METHOD http://host/path HTTP/1.1\n");
                    return;
                }

                Console.WriteLine(method + " " + target);

                if (target.Host == "google.com" && target.AbsolutePath == "/generate_204")
                    Respond(stream, "204 No Content", null, null);
                else if (target.Host == StatusHost && target.AbsolutePath == StatusPath && method == "GET")
                    Respond(stream, "200 OK", "text/html; charset=utf-8", FormPage());
                else if (target.Host == StatusHost && target.AbsolutePath == StatusPath && method == "POST")
                {
                    Dictionary<string, string> form = ParseForm(Encoding.ASCII.GetString(body, 0, read));
                    string pan, aadhaar;
                    form.TryGetValue("panNo", out pan);
                    form.TryGetValue("aadhaarNo", out aadhaar);
                    Respond(stream, "200 OK", "text/html; charset=utf-8", AnswerPage(Answer(pan ?? "", aadhaar ?? "")));
                }
                else
                    Respond(stream, "404 Not Found", "text/plain", "Not found: " + target + "\n");
            }
        }

        static string ReadLine(Stream stream)
        {
            var line = new StringBuilder();
            int b;
            while ((b = stream.ReadByte()) >= 0)
            {
                if (b == '\n')
                    return line.ToString().TrimEnd('\r');
                line.Append((char)b);
            }
            return line.Length > 0 ? line.ToString() : null;
        }

        static void Respond(Stream stream, string status, string contentType, string text)
        {
            byte[] content = text == null ? new byte[0] : Encoding.UTF8.GetBytes(text);
            var head = new StringBuilder();
            head.Append("HTTP/1.1 ").Append(status).Append("\r\n");
            if (contentType != null)
                head.Append("Content-Type: ").Append(contentType).Append("\r\n");
            head.Append("Content-Length: ").Append(content.Length).Append("\r\n");
            head.Append("Connection: close\r\n\r\n");
            byte[] headBytes = Encoding.ASCII.GetBytes(head.ToString());
            stream.Write(headBytes, 0, headBytes.Length);
            stream.Write(content, 0, content.Length);
            stream.Flush();
        }

        static Dictionary<string, string> ParseForm(string encoded)
        {
            var fields = new Dictionary<string, string>();
            foreach (string pair in encoded.Split('&'))
            {
                if (pair == "")
                    continue;
                int eq = pair.IndexOf('=');
                string name = eq < 0 ? pair : pair.Substring(0, eq);
                string value = eq < 0 ? "" : pair.Substring(eq + 1);
                fields[Decode(name)] = Decode(value);
            }
            return fields;
        }

        static string Decode(string s)
        {
            return Uri.UnescapeDataString(s.Replace('+', ' '));
        }

        static string Answer(string pan, string aadhaar)
        {
            pan = pan.Trim().ToUpperInvariant();
            aadhaar = aadhaar.Trim();

            if (!Regex.IsMatch(pan, "^[A-Z]{5}[0-9]{4}[A-Z]$"))
                return "Invalid PAN. Please retry";
            if (!Regex.IsMatch(aadhaar, "^[0-9]{12}$"))
                return "Invalid PAN or Aadhaar Number";

            string linked;
            if (!registry.TryGetValue(pan, out linked))
                return "PAN does not exist.";
            if (linked == aadhaar)
                return "Your PAN is linked to Aadhaar Number " + aadhaar;
            return "Link Aadhaar request is not found for the given PAN and Aadhaar Number";
        }

        static string FormPage()
        {
            return
                "<!DOCTYPE html>\n" +
                "<html>\n<head><title>Link Aadhaar Status</title></head>\n<body>\n" +
                "<h2>Link Aadhaar Status</h2>\n" +
                "<form id=\"ViewAadhaarLinkStatus\" name=\"ViewAadhaarLinkStatus\" action=\"ViewAadhaarLinkStatus.html\" method=\"post\">\n" +
                "<p><label for=\"ViewAadhaarLinkStatus_panNo\">Please enter PAN</label>\n" +
                "<input type=\"text\" id=\"ViewAadhaarLinkStatus_panNo\" name=\"panNo\" maxlength=\"10\" value=\"\"></p>\n" +
                "<p><label for=\"aadhaarNo\">Please enter your Aadhaar Number</label>\n" +
                "<input type=\"text\" id=\"aadhaarNo\" name=\"aadhaarNo\" maxlength=\"12\" value=\"\"></p>\n" +
                "<p><input type=\"submit\" value=\"View Link Aadhaar Status\"></p>\n" +
                "</form>\n</body>\n</html>\n";
        }

        static string AnswerPage(string answer)
        {
            return
                "<!DOCTYPE html>\n" +
                "<html>\n<head><title>Link Aadhaar Status</title></head>\n<body>\n" +
                "<h2>Link Aadhaar Status</h2>\n" +
                "<div id=\"linkStatus\">" + WebUtility.HtmlEncode(answer) + "</div>\n" +
                "</body>\n</html>\n";
        }
    }
}
