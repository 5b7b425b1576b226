using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;

/// <summary>The portal stand-in (port 8026) and the web host stand-in serving install/eReturn/Online (port 8126),
/// with web.config's Portal pointed at that portal for the run.</summary>
public class Servers : IDisposable
{
    public static readonly string Root = FindRoot(), Install = Path.Combine(Root, "install");
    static readonly string Config = Path.Combine(Install, "eReturn", "Online", "web.config");
    public const string Url = "http://localhost:8126/";
    readonly string config = File.ReadAllText(Config);
    readonly Process portal, host;
    readonly StringBuilder log = new StringBuilder();

    static string FindRoot()
    {
        var d = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
        while (!File.Exists(Path.Combine(d.FullName, "Suite.sln"))) d = d.Parent;
        return d.FullName;
    }

    public Servers()
    {
        File.WriteAllText(Config, Regex.Replace(config, "http://127.0.0.1:\\d+", "http://127.0.0.1:8026"));
        portal = Start("python3", "\"" + Path.Combine(Root, "stubs", "portal", "portal.py") + "\" 8026");
        portal.ErrorDataReceived += (s, e) => { lock (log) log.AppendLine(e.Data); };
        portal.BeginErrorReadLine();
        host = Start("mono", "iisexpress.exe /path:" + Path.Combine(Install, "eReturn", "Online") + " /port:8126");
        for (int i = 0; i < 60; i++)
            try { new WebClient().DownloadString(Url + "Error.htm"); break; } catch (WebException) { Thread.Sleep(500); }
    }

    static Process Start(string exe, string args)
    {
        var psi = new ProcessStartInfo(exe, args) { UseShellExecute = false, RedirectStandardError = true, WorkingDirectory = Install };
        psi.EnvironmentVariables["MONO_IOMAP"] = "all";
        return Process.Start(psi);
    }

    /// <summary>What the portal logged: its requests, and the OTPs it sent.</summary>
    public string Log { get { lock (log) return log.ToString(); } }

    public void Dispose()
    {
        host.Kill();
        portal.Kill();
        File.WriteAllText(Config, config);
    }
}

/// <summary>Each job through the pages as the host serves them: a client that sends what the pages' scripts send
/// (Init() clicks the page's button, the user types the captcha) against the portal stand-in's sample user.</summary>
public class WebPagesTests : IClassFixture<Servers>
{
    readonly Servers servers;
    readonly HttpClient web = new HttpClient(new HttpClientHandler { CookieContainer = new CookieContainer() }) { Timeout = TimeSpan.FromSeconds(15) };
    Uri at; // the page last shown
    string shown;
    const string Login = "ItaxMainLogin.aspx?U=ABCDE1234F&P=Sample%23123&D=01/01/1990&MSG1=Upload_now&SCode=";

    public WebPagesTests(Servers s) { servers = s; }

    static string SCode(double k) { return (Convert.ToDouble(DateTime.Now.ToString("yyyyddHHMM")) * k).ToString(); }

    string Show(HttpResponseMessage r) { at = r.RequestMessage.RequestUri; return shown = r.Content.ReadAsStringAsync().Result; }
    string Get(string page) { return Show(web.GetAsync(new Uri(at ?? new Uri(Servers.Url), page)).Result); }

    /// <summary>Submits the page's form with the button, as the browser does: its inputs, the fields typed.</summary>
    string Post(string html, string button, params string[] typed)
    {
        var form = new Dictionary<string, string>();
        foreach (Match m in Regex.Matches(html, "<input\\b[^>]*>"))
        {
            string name = Regex.Match(m.Value, "name=\"([^\"]*)\"").Groups[1].Value, value = Regex.Match(m.Value, "value=\"([^\"]*)\"").Groups[1].Value;
            if (name != "" && !Regex.IsMatch(m.Value, "type=\"(submit|radio)\"")) form[name] = WebUtility.HtmlDecode(value);
        }
        form[button] = "x";
        for (int i = 0; i < typed.Length; i += 2) form[typed[i]] = typed[i + 1];
        return Show(web.PostAsync(at, new FormUrlEncodedContent(form)).Result);
    }

    /// <summary>The captcha as the page shows it.</summary>
    string Captcha() { return Regex.Match(shown, ">(\\w{6})</text>").Groups[1].Value; }

    /// <summary>Form2's start of an upload (041 Form2.vb:64): login, the upload's captcha, e-verification → itax_eFiling.</summary>
    string Upload(string dsc, string everify, string code)
    {
        var xml = Path.Combine(Folder(), "return.xml");
        File.WriteAllText(xml, "<ITR><PAN>ABCDE1234F</PAN></ITR>");
        var page = Get(Login + SCode(87.37) + "&AY=2019&TType=eFile&Sec92E=N&FType=ZALVERIX-1&Audit_44AB=N&DSC=" + dsc + "&FP=" + xml);
        Assert.Contains("Upload now", page);
        return Post(page, "btnLogin", "txtCaptcha", Captcha(), "ddlEverify", everify, "txtCode", code);
    }

    static string Folder()
    {
        var d = Path.Combine(Path.GetTempPath(), "itaxonline-" + Guid.NewGuid().ToString("N").Substring(0, 8));
        Directory.CreateDirectory(d);
        return d;
    }

    static readonly HashSet<string> Acks = new HashSet<string>();

    /// <summary>The OTP the portal sent last (its log stands for the SMS).</summary>
    string Otp() { return Regex.Matches(servers.Log, "OTP (\\d{6}) sent").Cast<Match>().Last().Groups[1].Value; }

    /// <summary>Each upload of the PAN and year shows its own acknowledgement number, not an earlier one's.</summary>
    void AckAndLogout()
    {
        var ack = Regex.Match(Get("GetAck_AfterEfile.aspx"), "Acknowledgement Number.*<b>(\\d{15})</b>").Groups[1].Value;
        Assert.True(ack != "" && Acks.Add(ack), ack);
        Assert.Contains("GET /e-Filing/Logout.html", servers.Log);
    }

    [Fact]
    public void Job1_UploadsWithItrvThenShowsTheAcknowledgementNumber()
    {
        var page = Upload("N", "ITRV", "");
        Assert.Contains("Init();", page);
        page = Post(page, "btnSubmit");
        Assert.Contains("Now you have to e-Verify the return", page);
        Assert.Contains("Call_GetAck();", page);
        AckAndLogout();
    }

    [Theory]
    [InlineData("DSC"), InlineData("EVC"), InlineData("ADH"), InlineData("ADHGEN")]
    public void Job2_UploadsWithDscEvcOrAadhaar(string how)
    {
        string page;
        if (how == "DSC")
        {
            page = Upload("Y", "", "");
            Assert.Contains("USBSignerApplet.jar", page);
            Assert.Contains("Invalid Certificate on the USB Token !", Post(page, "btnSign", "hdnSig", "c2ln", "hdnEncKey", "a2V5", "hdnCerChain", "short"));
            page = Post(Upload("Y", "", ""), "btnSign", "hdnSig", "c2ln", "hdnEncKey", "a2V5", "hdnCerChain", "TUlJQ2hhaW4uLi4=");
        }
        else if (how == "ADHGEN")
        {
            page = Upload("N", how, "");
            Assert.Contains("txtadhOtp", page);
            page = Post(page, "btnOtp", "txtadhOtp", Otp());
        }
        else
        {
            if (how == "ADH") Upload("N", "ADHGEN", ""); // ADH takes an OTP sent before, typed at the login
            page = Post(Upload("N", how, how == "EVC" ? "AB12CD34EF" : Otp()), "btnSubmit");
        }
        Assert.Contains(how == "DSC" ? "successfully</span> with DSC" : how == "EVC" ? "verified with EVC" : "verified with Aadhaar", page);
        AckAndLogout();
    }

    [Fact]
    public void Job3_Get26asUnzipsThePortalsZipWithTheDateOfBirth()
    {
        var folder = Folder();
        var page = Get(Login + SCode(87.37) + "&AY=2019&TType=26AS&FP=" + folder);
        Assert.Contains("File Downloaded", Post(page, "btnLoad"));
        Assert.Contains("PAN^ABCDE1234F", File.ReadAllText(Path.Combine(folder, "ABCDE1234F-2019.txt")));
        Assert.False(File.Exists(Path.Combine(folder, "ABCDE1234F-2019.zip")));
    }

    [Fact]
    public void Job4_GetackSavesTheItrvWithoutPassword()
    {
        var folder = Folder();
        var page = Get(Login + SCode(87.37) + "&AY=2018&TType=ITRV&FP=" + folder);
        Assert.Contains("ZALVERIX-V File Downloaded Successfully !", Post(page, "btnLoad"));
        var pdf = File.ReadAllText(Path.Combine(folder, "ABCDE1234F-2018.pdf"));
        Assert.StartsWith("%PDF", pdf);
        Assert.DoesNotContain("/Encrypt", pdf);
    }

    [Fact]
    public void Job5_ItaxAddCAChangesTheCaAfterConfirmation()
    {
        var page = Post(Get(Login + SCode(87.37) + "&AY=2019&TType=AddCA&FType=ZALVERIX-1&MN=654321"), "btnLoad");
        Assert.Contains("</svg>", page);
        page = Post(page, "btnLoad", "hdn1", Captcha());
        Assert.Contains("Would you like to proceed with the change?", page);
        Assert.Contains("Sample Chartered Accountant Two has been added as your CA", Post(page, "btnSubmit", "rdbtnSelect", "1"));
    }

    [Fact]
    public void Job6_ItrvRcptAndITaxGet26ASLogInThemselves()
    {
        var folder = Folder() + "/new/";
        string query = "?U=AAATZ7001A&D=01/04/1990&Ayr=2018-19&TPath=" + folder + "&P="; // password Seva#1&2
        Assert.Contains("Your ZALVERIX-V Receipt File Path -->> " + folder + "AAATZ7001A2018-19.pdf", Post(Get("ITRVRcpt.aspx" + query + "Seva%231%262&SCode=" + SCode(43.67)), "btnLoad"));
        Assert.DoesNotContain("/Encrypt", File.ReadAllText(folder + "AAATZ7001A2018-19.pdf"));
        folder += "26as/";
        query = query.Replace("new/", "new/26as/");
        Assert.Contains("Your 26AS File Path -->> " + folder + "AAATZ7001A-2018-19.txt", Post(Get("ITaxGet26AS.aspx" + query + "Seva%231%262&SCode=" + SCode(89.96)), "btnLoad"));
        Assert.True(File.Exists(folder + "AAATZ7001A-2018-19.txt"));
        Assert.Contains("Invalid PAN, password or date of birth", Post(Get("ITaxGet26AS.aspx" + query + "wrong&SCode=" + SCode(89.96)), "btnLoad"));
    }

    [Fact]
    public void Job7_PdfviewHandsTheFileToPdfInitAndAWrongSCodeGoesToError()
    {
        var file = Path.Combine(Folder(), "pdf.json");
        File.WriteAllText(file, "{\"a\":\r\n\t\"b\\\\c\"}");
        Assert.Contains("Pdf_Init('{\\\"a\\\":\\\"bc\\\"}');", Get("pdfview.aspx?FP=" + file + "&SCode=" + SCode(52.79)));
        Get("pdfview.aspx?FP=" + file + "&SCode=1");
        Assert.EndsWith("/Error.htm", at.AbsolutePath);
        Get(Login + "1&AY=2019&TType=eFile");
        Assert.EndsWith("/Error.htm", at.AbsolutePath);
    }
}
