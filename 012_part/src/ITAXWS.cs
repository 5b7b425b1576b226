using System;
using System.Collections.Specialized;
using System.Configuration;
using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;

namespace ItaxWS
{
    /// <summary>
    /// The web pages' helper: every request of a page to the tax department's sites goes through it, with the
    /// page's cookies; the site's address (https://host) is replaced by the one web.config appSettings "Portal"
    /// names. It also reads out of the replies what the pages need: fields, divs, request IDs, acknowledgement numbers.
    /// </summary>
    public class ITAXWS
    {
        /// <summary>Last URL requested (as the page named it).</summary>
        public string reqUrl;
        private int status; // status of the last reply

        private const RegexOptions I = RegexOptions.IgnoreCase | RegexOptions.Singleline;

        private HttpWebRequest NewRequest(string url, string referer, string method, string accept, CookieContainer cc)
        {
            reqUrl = url;
            status = 0;
            var r = (HttpWebRequest)WebRequest.Create(Regex.Replace(url, "^https?://[^/]+", ConfigurationManager.AppSettings["Portal"].TrimEnd('/')));
            r.Method = method ?? "GET";
            r.Accept = accept;
            r.Referer = referer;
            r.CookieContainer = cc;
            r.UserAgent = "Mozilla/5.0";
            return r;
        }

        private HttpWebResponse Send(HttpWebRequest r, byte[] body)
        {
            if (body != null)
                using (var s = r.GetRequestStream()) s.Write(body, 0, body.Length);
            var resp = (HttpWebResponse)r.GetResponse();
            status = (int)resp.StatusCode;
            return resp;
        }

        /// <summary>A request with the cookies of cc; without postData it sends no body.</summary>
        public HttpWebResponse GetWebResponse(string url, string referer, string method, string accept, CookieContainer cc, string contentType = null, string postData = null)
        {
            var r = NewRequest(url, referer, method, accept, cc);
            r.ContentType = contentType;
            return Send(r, postData == null ? null : Encoding.UTF8.GetBytes(postData));
        }

        /// <summary>The same, returning the reply's text.</summary>
        public string GetWebResponseString(string url, string referer, string method, string accept, CookieContainer cc, string contentType = null, string postData = null)
        {
            using (var resp = GetWebResponse(url, referer, method, accept, cc, contentType, postData))
            using (var sr = new StreamReader(resp.GetResponseStream()))
                return sr.ReadToEnd();
        }

        /// <summary>
        /// Multipart POST: requestId, the fields, the file at filePath (xmlFile) and, with DSC, the signer's
        /// string PAN##@##Form##@##AY##@##Signature##@##EncKey##@##CertChain: the signature as the file
        /// PAN_Form_AY.sig (dscSignFile), encKey and certChain.
        /// </summary>
        public HttpWebResponse GetWebResponseFileUpload(string url, string referer, string method, string accept, CookieContainer cc, NameValueCollection fields, string filePath, string fileName, string requestId, string dsc)
        {
            var r = NewRequest(url, referer, method, accept, cc);
            string b = "----ItaxWS" + DateTime.Now.Ticks.ToString("x");
            r.ContentType = "multipart/form-data; boundary=" + b;
            var body = new MemoryStream();
            Action<string, string, byte[]> part = (name, file, data) =>
            {
                var head = Encoding.UTF8.GetBytes("--" + b + "\r\nContent-Disposition: form-data; name=\"" + name + "\"" +
                    (file == null ? "" : "; filename=\"" + file + "\"\r\nContent-Type: application/octet-stream") + "\r\n\r\n");
                body.Write(head, 0, head.Length);
                body.Write(data, 0, data.Length);
                body.Write(new byte[] { 13, 10 }, 0, 2);
            };
            part("requestId", null, Encoding.UTF8.GetBytes(requestId));
            foreach (string k in fields)
                part(k, null, Encoding.UTF8.GetBytes(fields[k]));
            if (!string.IsNullOrEmpty(dsc))
            {
                string[] d = Regex.Split(dsc, "##@##");
                part("dscSignFile", d[0] + "_" + d[1] + "_" + d[2] + ".sig", Encoding.UTF8.GetBytes(d[3]));
                part("encKey", null, Encoding.UTF8.GetBytes(d[4]));
                part("certChain", null, Encoding.UTF8.GetBytes(d[5]));
            }
            part("xmlFile", fileName, File.ReadAllBytes(filePath));
            var end = Encoding.UTF8.GetBytes("--" + b + "--\r\n");
            body.Write(end, 0, end.Length);
            return Send(r, body.ToArray());
        }

        private static string Attr(string tag, string name)
        {
            var m = Regex.Match(tag, "(?<![\\w-])" + name + "\\s*=\\s*([\"'])(.*?)\\1", I);
            return m.Success ? HttpUtility.HtmlDecode(m.Groups[2].Value) : null;
        }

        /// <summary>Value of the input whose id (byId) or name is name; "" if none.</summary>
        public string GetFieldValue(string html, string name, bool ignoreCase, bool byId)
        {
            foreach (Match m in Regex.Matches(html, "<input\\b[^>]*>", I))
                if (string.Equals(Attr(m.Value, byId ? "id" : "name"), name, ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal))
                    return Attr(m.Value, "value") ?? "";
            return "";
        }

        /// <summary>The request ID a portal page carries for the next step (its input requestId).</summary>
        public string GETUPLOADCode(string html)
        {
            return GetFieldValue(html, "requestId", false, false);
        }

        /// <summary>The action of the page's (login) form.</summary>
        public string getposturl(string html)
        {
            var m = Regex.Match(html, "<form\\b[^>]*>", I);
            return m.Success ? Attr(m.Value, "action") ?? "" : "";
        }

        /// <summary>The first div whose attribute holds value (a word of it): its HTML (outer) or its inner HTML; "" if none.</summary>
        private static string Div(string html, string attr, string value, bool outer)
        {
            foreach (Match m in Regex.Matches(html, "<div\\b[^>]*>", I))
            {
                var v = Attr(m.Value, attr);
                if (v == null || Array.IndexOf(v.Split(' '), value) < 0) continue;
                int depth = 1, at = m.Index + m.Length;
                for (var t = new Regex("<(/?)div\\b[^>]*>", I).Match(html, at); t.Success; t = t.NextMatch())
                    if ((depth += t.Groups[1].Value == "" ? 1 : -1) == 0)
                        return outer ? html.Substring(m.Index, t.Index + t.Length - m.Index) : html.Substring(at, t.Index - at);
                return outer ? html.Substring(m.Index) : html.Substring(at);
            }
            return "";
        }

        private static string Text(string inner)
        {
            return Regex.Replace(HttpUtility.HtmlDecode(Regex.Replace(inner, "<[^>]*>", " ")), "\\s+", " ").Trim();
        }

        /// <summary>HTML of the div with that id.</summary>
        public string GetDiv(string html, string id) { return Div(html, "id", id, true); }
        /// <summary>Text of the div with that id.</summary>
        public string GetDivInnTEXTById(string html, string id) { return Text(Div(html, "id", id, false)); }
        /// <summary>Text of the div of that class.</summary>
        public string GetDivInnTEXTByClass(string html, string cls) { return Text(Div(html, "class", cls, false)); }
        /// <summary>Text of the error div of a form field (errorFor).</summary>
        public string GetDivInnTEXT(string html, string field) { return Text(Div(html, "errorFor", field, false)); }

        /// <summary>The number after key in the first table row whose cell starts with the year; "" if none.</summary>
        private static string Ack(string html, string year, string key)
        {
            foreach (Match row in Regex.Matches(html, "<tr\\b.*?</tr>", I))
            {
                if (!Regex.IsMatch(row.Value, ">\\s*" + Regex.Escape(year.Trim()))) continue;
                var m = Regex.Match(row.Value, Regex.Escape(key) + "\\W*(\\d+)");
                if (m.Success) return m.Groups[1].Value;
            }
            return "";
        }

        /// <summary>Acknowledgement number of that assessment year among the returns the page lists.</summary>
        public string GetAck(string html, string assYr) { return Ack(html, assYr, "ackNumber="); }
        /// <summary>Acknowledgement number of that assessment year in the returns' div, marked by tag.</summary>
        public string ChkSessionAckNo(string div, string assYear, string tag) { return Ack(div, assYear, tag); }

        /// <summary>
        /// "OK" when the connection the page goes on with holds: the login gave a request ID and the last
        /// request was answered (ITaxGet26AS calls it after TRACES' login and shows reqUrl otherwise).
        /// </summary>
        public string ChkSpCon(string requestId)
        {
            return !string.IsNullOrEmpty(requestId) && status == 200 ? "OK" : "No connection";
        }

        /// <summary>Ends the portal login of that request ID.</summary>
        public void ITaxLogOut(string referer, string requestId, CookieContainer cc)
        {
            GetWebResponseString("https://incometaxindiaefiling.gov.in/e-Filing/Logout.html?ID=" + requestId, referer, "GET", "text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8", cc);
        }

        /// <summary>Saves the portal's captcha for this login as imgFolder\captcha.svg; "OK" or the error.</summary>
        public string setCapcha(string referer, CookieContainer cc, string imgFolder)
        {
            try
            {
                Directory.CreateDirectory(imgFolder);
                using (var resp = GetWebResponse("https://incometaxindiaefiling.gov.in/e-Filing/CreateCaptcha.do", referer, "GET", "image/*", cc))
                using (var f = File.Create(Path.Combine(imgFolder, "captcha.svg")))
                    resp.GetResponseStream().CopyTo(f);
                return "OK";
            }
            catch (Exception ex)
            {
                return ex.Message;
            }
        }

        public string UnZipFiles(string zipPathAndFile, string outputFolder, string password, bool deleteZipFile)
        {
            return new PelsaVel.PelsaVel().UnZipFiles(zipPathAndFile, outputFolder, password, deleteZipFile);
        }
    }
}
