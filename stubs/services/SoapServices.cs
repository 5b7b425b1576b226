// Stands in for the maker's SOAP 1.1 services (document/literal): JALRIVIAService
// (JALRIVIAGetDirectorMasterData, called by 021 GetDINDetails) and GenSMS (GenSMS1, GenSMS2, called
// by 044 GenSMS). Listens on http://127.0.0.1:<port>/ (any path) and answers from its data folder:
//   directors.txt  DIN<TAB>master data        (JALRIVIAGetDirectorMasterData)
//   smsclients.txt client<TAB>user<TAB>password<TAB>sender text  (GenSMS1 checks, GenSMS2 answers)
//   sms-sent.txt   written: one line per SMS accepted by GenSMS1 (client, mobile, time, message)
// Usage: mono SoapServices.exe <port> [dataFolder = <exe folder>/services]. Prints "listening" when ready.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml;

static class SoapServices
{
    static string data;

    static void Main(string[] args)
    {
        data = args.Length > 1 ? args[1] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "services");
        var http = new HttpListener();
        http.Prefixes.Add("http://127.0.0.1:" + args[0] + "/");
        http.Start();
        Console.WriteLine("listening");
        while (true)
        {
            var ctx = http.GetContext();
            string body, status = "200";
            try
            {
                var doc = new XmlDocument();
                doc.Load(ctx.Request.InputStream);
                var req = doc.DocumentElement.GetElementsByTagName("Body", "http://schemas.xmlsoap.org/soap/envelope/")[0]
                    .ChildNodes.OfType<XmlElement>().First();
                Func<string, string> arg = n => req.ChildNodes.OfType<XmlElement>().FirstOrDefault(e => e.LocalName == n)?.InnerText ?? "";
                string result = Answer(req.LocalName, arg);
                body = "<" + req.LocalName + "Response xmlns=\"" + req.NamespaceURI + "\"><" + req.LocalName + "Result>"
                    + SecurityElement(result) + "</" + req.LocalName + "Result></" + req.LocalName + "Response>";
            }
            catch (Exception ex)
            {
                status = "500";
                body = "<soap:Fault><faultcode>soap:Server</faultcode><faultstring>" + SecurityElement(ex.Message) + "</faultstring></soap:Fault>";
            }
            var bytes = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>"
                + body + "</soap:Body></soap:Envelope>");
            ctx.Response.StatusCode = int.Parse(status);
            ctx.Response.ContentType = "text/xml; charset=utf-8";
            ctx.Response.ContentLength64 = bytes.Length;
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            ctx.Response.Close();
        }
    }

    static string SecurityElement(string s) => System.Security.SecurityElement.Escape(s);

    // The row of a tab-separated data file whose first field is key (null if none).
    static string[] Row(string file, string key) =>
        File.ReadAllLines(Path.Combine(data, file)).Select(l => l.Split('\t')).FirstOrDefault(r => r[0] == key);

    static string Answer(string op, Func<string, string> arg)
    {
        switch (op)
        {
            case "JALRIVIAGetDirectorMasterData":
                if (arg("SCode") != "MDA  GetMasterDIRData") return "Invalid service code";
                return Row("directors.txt", arg("DIN"))?[1] ?? "No record found";
            case "GenSMS1":
                var c = Row("smsclients.txt", arg("TempClient"));
                bool ok = c != null && c[1] == arg("TempUserID") && c[2] == arg("TempUserPass")
                    && double.Parse(arg("TempMobile"), System.Globalization.CultureInfo.InvariantCulture) > 0;
                if (ok)
                    File.AppendAllText(Path.Combine(data, "sms-sent.txt"), string.Join("\t", arg("TempClient"),
                        arg("TempMobile"), arg("TempTime"), arg("TempMess")) + "\n");
                return ok ? "true" : "false";
            case "GenSMS2":
                return Row("smsclients.txt", arg("TempClient"))?[3] ?? "";
        }
        throw new InvalidOperationException("Operation not served by the stand-in: " + op);
    }
}
