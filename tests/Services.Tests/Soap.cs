/*
 * Builds SOAP 1.1 envelopes by hand, posts them through the site's shared HTTP client, and picks
 * the method's response element out of the reply. ReceiveOneMail opens a loopback SMTP listener on
 * a free port and rewrites the MailDetails rows to point at it. A test must call ReceiveOneMail
 * before it triggers a mail, so that the listener is open and the settings are in place, and then
 * read the task's result. The assembly attribute turns off parallel xUnit runs, so tests that
 * rewrite shared rows such as MailDetails never run at once.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Security;
using System.Text;
using System.Threading.Tasks;
using System.Xml.Linq;
using Global.Tests;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace Services.Tests
{
    /// <summary>SOAP 1.1 calls to the running site's services, and a one-message SMTP server.</summary>
    static class Soap
    {
        /// <summary>
        /// Both the method element in the request and the response element are in this namespace,
        /// and Get finds only children in it.
        /// </summary>
        static readonly XNamespace Tempuri = "http://tempuri.org/";

        /// <summary>Calls the method with its arguments as name, value pairs; answers its response element.</summary>
        public static XElement Call(string service, string method, params object[] args)
        {
            var body = new StringBuilder();
            // Arguments alternate name and value, so an odd count puts args[i + 1] out of range.
            // Names go in unescaped and values are escaped. A bool is written as lowercase true or
            // false, because Convert.ToString(true) would give "True".
            for (int i = 0; i < args.Length; i += 2)
                body.Append($"<{args[i]}>{SecurityElement.Escape(args[i + 1] is bool b ? (b ? "true" : "false") : Convert.ToString(args[i + 1]))}</{args[i]}>");
            // The method element declares the default namespace, so every argument element
            // inherits it.
            var request = new StringContent("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">" +
                $"<soap:Body><{method} xmlns=\"http://tempuri.org/\">{body}</{method}></soap:Body></soap:Envelope>", Encoding.UTF8, "text/xml");
            // SOAP 1.1 needs a quoted SOAPAction header; here it is the namespace followed by the
            // method name.
            request.Headers.Add("SOAPAction", $"\"http://tempuri.org/{method}\"");
            // The call blocks on .Result, and the status code is never checked, so a fault body is
            // parsed like any other reply.
            string answer = Site.Client.PostAsync(service, request).Result.Content.ReadAsStringAsync().Result;
            // For method AddEmployee this looks for an AddEmployeeResponse element at any depth.
            var response = XDocument.Parse(answer).Descendants(Tempuri + method + "Response").FirstOrDefault();
            // With no such element, for example on a SOAP fault, the raw reply becomes the
            // exception message.
            return response ?? throw new Exception(answer);
        }

        /// <summary>The text of the response's element with this name.</summary>
        public static string Get(this XElement response, string name) => response.Element(Tempuri + name)?.Value;

        /// <summary>Points the site's mail at a listener that takes one message; the task answers the conversation.</summary>
        public static Task<string> ReceiveOneMail()
        {
            // Port 0 lets the OS pick a free port, which is read back from LocalEndpoint below.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            // There is no WHERE clause, so every MailDetails row now points at this listener.
            Site.Sql("UPDATE MailDetails SET SMTPHost='127.0.0.1', Port=@Port, SMTPUserName=''", "@Port", ((IPEndPoint)listener.LocalEndpoint).Port);
            return Task.Run(() =>
            {
                // Blocks until the first connection arrives; stopping the listener next refuses
                // any later ones while this client stays open.
                using (var client = listener.AcceptTcpClient())
                using (var stream = client.GetStream())
                using (var reader = new StreamReader(stream))
                using (var writer = new StreamWriter(stream) { AutoFlush = true, NewLine = "\r\n" })
                {
                    listener.Stop();
                    var log = new StringBuilder();
                    // An SMTP server speaks first, so the 220 greeting goes out before anything is
                    // read.
                    writer.WriteLine("220 localhost");
                    bool inData = false;
                    for (string line; (line = reader.ReadLine()) != null;)
                    {
                        log.AppendLine(line);
                        // Inside DATA, body lines get no reply and only a lone "." ends the
                        // message. Outside it, any command other than DATA or QUIT gets 250.
                        if (inData) { if (line == ".") { inData = false; writer.WriteLine("250 OK"); } }
                        else if (line.StartsWith("DATA")) { inData = true; writer.WriteLine("354 go on"); }
                        else if (line.StartsWith("QUIT")) { writer.WriteLine("221 bye"); break; }
                        else writer.WriteLine("250 OK");
                    }
                    // The log holds only the client's lines, body and final "." included, one per
                    // line.
                    return log.ToString();
                }
            });
        }
    }
}
