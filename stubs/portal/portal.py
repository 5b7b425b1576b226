#!/usr/bin/env python3
"""Stands in for the tax department's sites: the e-filing portal (paths /e-Filing/..., used by 010's login
filler and by the web pages of eReturn/Online through their ItaxWS helper) and TRACES (paths /serv/..., 26AS).
A local HTTP server on 127.0.0.1 (port: first argument, default 8010). GET serves the pages under pages/
(query ignored) with {captcha}, {captchaId}, {message}, {requestId}, {returns} filled in, or a handler in GET;
POST goes to the handler named in POST.
Store, beside this file: users.txt (`PAN|password|dd/mm/yyyy` a line), returns.txt (filed returns,
`PAN|assessment year|form|acknowledgement number`; uploads are added while it runs), ca.txt (chartered
accountants, `membership number|name|PAN:form:year ...` the assignments they hold). What it sends out is
made at run time: the captcha (an SVG image), ITR-V PDFs locked with lower(PAN)+DOB digits as user and
owner password (qpdf), 26AS zips locked with the DOB digits (zip). An OTP it sends to a mobile is
written to its log (stderr), as is every request.
Add an endpoint: a function (handler, form dict, session) -> None, listed in GET or POST under its path."""
import base64, hashlib, hmac, html, os, random, string, subprocess, sys, tempfile, time, urllib.parse
from email import policy
from email.parser import BytesParser
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

HERE = os.path.dirname(os.path.abspath(__file__))
LOGIN = "/e-Filing/UserLogin/LoginHome.html"
CAPTCHAS = {}  # captchaId (the login page's requestId) -> the 6 characters shown on that login page
SESSIONS = {}  # JSESSIONID -> {"pan", "id" (the requestId its pages carry), "captcha", "traces", "pending"}
OTPS = {}      # PAN -> the last Aadhaar OTP sent for it
UPLOADS = []   # [PAN, year, form, ack] of the returns uploaded while running
LINKS = {}     # (PAN, form, year) -> membership number of the CA assigned at run time
TIMES = set()  # TRACES time stamps handed out
SECRET = os.urandom(16)


def rows(name):
    return [l.rstrip("\n").split("|") for l in open(os.path.join(HERE, name), encoding="utf-8") if "|" in l]


def user(pan):
    return next((u for u in rows("users.txt") if u[0] == pan), None)


def returns(pan):
    return [r for r in (rows("returns.txt") + UPLOADS)[::-1] if r[0] == pan]  # newest first


def cas():
    return {c[0]: c for c in rows("ca.txt")}


def assigned(pan, form, year):
    key = (pan, form, year)
    if key in LINKS:
        return LINKS[key]
    return next((mn for mn, c in cas().items() if ":".join(key) in c[2].split()), None)


def code(n, chars=string.ascii_uppercase + string.digits):
    return "".join(random.choices(chars, k=n))


def page(h, path, message="", s=None):
    cid = code(10, string.digits)
    CAPTCHAS[cid] = code(6)
    text = open(os.path.join(HERE, "pages", path.lstrip("/")), encoding="utf-8").read()
    lines = "".join(f'<tr><td>{r[1]}</td><td>{r[2]}</td><td><a href="/e-Filing/MyAccount/ViewMyDetails.html?ID={s["id"]}&amp;ackNumber={r[3]}">{r[3]}</a></td></tr>'
                    for r in returns(s["pan"])) if s else ""
    for k, v in {"captcha": CAPTCHAS[cid], "captchaId": cid, "message": html.escape(message),
                 "requestId": s["id"] if s else "", "returns": lines}.items():
        text = text.replace("{" + k + "}", v)
    h.reply(200, text)


def form(h, fid, body, s):
    """A page of the portal: a form with its request ID and what it holds."""
    h.reply(200, f'<!DOCTYPE html><html><body><form id="{fid}" method="post">'
                 f'<input type="hidden" name="requestId" id="requestId" value="{s["id"] if s else ""}">{body}</form></body></html>')


def login(h, f, s):
    """010's browser form sends the captcha; the web pages (014 ITRVRcpt) send the login page's requestId and dob."""
    want = CAPTCHAS.pop(f.get("captchaId") or f.get("requestId", ""), None)
    if want is None or ("captchaId" in f and want != f.get("captchaCode", "").upper()):
        return page(h, LOGIN, "Invalid captcha")
    u = user(f.get("userName", "").upper())
    if not u or u[1:3] != [f.get("password", ""), f.get("dob") or f.get("dateField", "")]:
        return page(h, LOGIN, "Invalid PAN, password or date of birth")
    sid = code(24)
    SESSIONS[sid] = {"pan": u[0], "id": code(12, string.digits)}
    h.send_response(303)
    h.send_header("Set-Cookie", f"JSESSIONID={sid}; Path=/")
    h.send_header("Location", "/e-Filing/MyAccount/UploadReturn.html")
    h.send_header("Content-Length", "0")
    h.end_headers()


def captcha(h, f, s):
    s["captcha"] = code(6)
    h.reply(200, f'<svg xmlns="http://www.w3.org/2000/svg" width="120" height="30"><text x="8" y="22" font-size="20">{s["captcha"]}</text></svg>', "image/svg+xml")


def otp(h, f, s):
    """Generate: a new OTP to the mobile linked with the PAN's Aadhaar (the log stands for the SMS); submit: the form only."""
    if "Generate" in h.path:
        OTPS[s["pan"]] = code(6, string.digits)
        sys.stderr.write(f"OTP {OTPS[s['pan']]} sent to the mobile of {s['pan']}\n")
    form(h, "aadhaarOtpForm", '<input type="text" name="aadhaarOtp" id="aadhaarOtp">', s)


def upload(h, f, s):
    """Multipart: requestId, retDtlsBean.* fields, captchaCode, the return (xmlFile); with DSC the signature
    (dscSignFile), encKey and certChain; with EVC retDtlsBean.evc; with Aadhaar aadhaarOtp."""
    opt, err = f.get("retDtlsBean.evcOption", ""), ""
    if f.get("captchaCode", "").upper() != s.get("captcha"):
        err = "Invalid Code. Please enter the code as appearing in the Image."
    elif f.get("retDtlsBean.panNo") != s["pan"]:
        err = "The PAN of the return is not the PAN of the user."
    elif not f.get("xmlFile", b"").lstrip().startswith(b"<"):
        err = "Please upload a valid XML file."
    elif opt == "DSC" and not (f.get("dscSignFile") and len(f.get("certChain", "")) >= 10):
        err = "Invalid signature file."
    elif opt == "UNUSEDEVC" and not (len(f.get("retDtlsBean.evc", "")) == 10 and f["retDtlsBean.evc"].isalnum()):
        err = "Invalid EVC."
    elif opt == "AADHAAR" and f.get("aadhaarOtp", "") != OTPS.get(s["pan"]):
        err = "Invalid Aadhaar OTP."
    elif opt not in ("DSC", "UNUSEDEVC", "AADHAAR", "ITRV"):
        err = "Please select the option to verify the return."
    if err:
        return form(h, "UploadReturnWithOptedEVerification", f'<div class="error">{err}</div><input type="text" name="retDtlsBean.bankId">', s)
    s.pop("captcha")
    ack = code(15, string.digits)
    UPLOADS.append([s["pan"], f.get("retDtlsBean.asstYear", ""), f.get("retDtlsBean.formName", ""), ack])
    form(h, "UploadSuccess", f'<div class="success">Return uploaded. Acknowledgement number {ack}</div>', s)


def returns_link(h, f, s):
    form(h, "ViewReturnsFormsPage", '<input type="hidden" name="userType" id="ViewReturnsFormsPage_userType" value="1">'
         '<input type="hidden" name="userRoleId" id="ViewReturnsFormsPage_userRoleId" value="1">', s)


def returns_page(h, f, s):
    mine = returns(f.get("panNo", "")) if f.get("panNo") == s["pan"] and f.get("dropkey") == "ViewMyReturnsZALVERIX" else []
    if not mine:
        return form(h, "ViewReturns", "No e-Filing records found", s)
    form(h, "ViewReturns", '<div id="ITRV"><table>' + "".join(
        f"<tr><td>{r[1]}</td><td>{r[2]}</td><td><a href=\"#\" onclick=\"return MDAGetITRV1('{r[3]}');\">{r[3]}</a></td></tr>" for r in mine) + "</table></div>", s)


def itrv(h, f, s):
    """The ITR-V of an acknowledgement number of the user: a PDF locked with lower(PAN)+DOB digits."""
    r = next((r for r in returns(s["pan"]) if r[3] == f.get("ackNumber")), None)
    if not r:
        return form(h, "ViewMyDetails", '<div class="error">No ITR-V for that acknowledgement number.</div>', s)
    text = f"ITR-V Acknowledgement  PAN {r[0]}  Assessment year {r[1]}  Form {r[2]}  Acknowledgement number {r[3]}"
    objs = ["<</Type/Catalog/Pages 2 0 R>>", "<</Type/Pages/Kids[3 0 R]/Count 1>>",
            "<</Type/Page/Parent 2 0 R/MediaBox[0 0 595 842]/Contents 4 0 R/Resources<</Font<</F1 5 0 R>>>>>>",
            None, "<</Type/Font/Subtype/Type1/BaseFont/Helvetica>>"]
    stream = f"BT /F1 12 Tf 40 780 Td ({text}) Tj ET"
    objs[3] = f"<</Length {len(stream)}>>stream\n{stream}\nendstream"
    pdf, offs = "%PDF-1.4\n", []
    for i, o in enumerate(objs):
        offs.append(len(pdf))
        pdf += f"{i + 1} 0 obj\n{o}\nendobj\n"
    xref = len(pdf)
    pdf += f"xref\n0 {len(objs) + 1}\n0000000000 65535 f \n" + "".join(f"{o:010d} 00000 n \n" for o in offs)
    pdf += f"trailer\n<</Size {len(objs) + 1}/Root 1 0 R>>\nstartxref\n{xref}\n%%EOF\n"
    pwd = r[0].lower() + user(r[0])[2].replace("/", "")
    with tempfile.TemporaryDirectory() as d:
        open(os.path.join(d, "in.pdf"), "w").write(pdf)
        subprocess.run(["qpdf", "--encrypt", pwd, pwd, "128", "--use-aes=y", "--", "in.pdf", "out.pdf"], cwd=d, check=True)
        body = open(os.path.join(d, "out.pdf"), "rb").read()
    h.reply(200, body, "application/pdf", {"Content-Disposition": f"attachment;filename={r[3]}.pdf"})


def view26as(h, f, s):
    data = base64.b64encode(f"{s['pan']}|{time.time()}".encode()).decode()
    form(h, "view26AS", f'<input type="hidden" name="data" id="view26AS_data" value="{data}">'
         f'<input type="hidden" name="signature" id="view26AS_signature" value="{hmac.new(SECRET, data.encode(), "sha256").hexdigest()}">', s)


def traces_login(h, f, s):
    """TRACES takes the user from the portal with the signed data of View26AS.html."""
    ok = hmac.compare_digest(hmac.new(SECRET, f.get("data", "").encode(), "sha256").hexdigest(), f.get("signature", ""))
    s["traces"] = ok and base64.b64decode(f["data"]).decode().split("|")[0] == s["pan"]
    h.reply(200, "<html><body>Welcome to TRACES</body></html>" if s["traces"] else "<html><body>Invalid request</body></html>")


def traces_page(h, f, s):
    h.reply(200, '<html><body><form id="ASForm">View Tax Credit (Form 26AS)</form></body></html>' if s.get("traces") else "<html><body>Session expired</body></html>")


def form26as(h, f, s):
    """tapn/srv: time stamp, then the zip for that time stamp (the portal's user); serv: the zip after TRACES' login."""
    if f.get("reqtype") == "getTimeStamp":
        t = base64.urlsafe_b64encode(os.urandom(7)).decode()
        TIMES.add(t)
        return h.reply(200, f'[{{"enc1":"{t}"}}]', "application/json")
    if f.get("reqtype") != "GetTaxPayer" or ("/tapn/" in h.path and f.get("reqTime", "").replace(".", "=") not in TIMES) or ("/tapn/" not in h.path and not s.get("traces")):
        return h.reply(200, "<html><body>Invalid request</body></html>")
    pan, year = s["pan"], f.get("assessYear", "")
    name = f"{pan}-{year}"
    with tempfile.TemporaryDirectory() as d:
        open(os.path.join(d, name + ".txt"), "w").write(f"Annual Tax Statement (Form 26AS)\nPAN^{pan}\nAssessment Year^{year}\n")
        subprocess.run(["zip", "-q", "-P", user(pan)[2].replace("/", ""), name + ".zip", name + ".txt"], cwd=d, check=True)
        body = open(os.path.join(d, name + ".zip"), "rb").read()
    h.reply(200, body, "application/zip", {"Content-Disposition": f"attachment; filename={name}.zip"})


def ca_link(h, f, s):
    form(h, "addCALink", '<input type="hidden" name="userType" value="1">', s)


def ca_detail(h, f, s):
    c = cas().get(f.get("membershipNumber", ""))
    h.reply(200, f"<caName>{c[1]}</caName>" if c else "null", "text/xml")


def ca_add(h, f, s):
    """Adds the CA for the PAN's form and year; one assigned already → asks to proceed with the change."""
    pan, fm, yr, mn = f.get("addCABean.pan"), f.get("addCABean.formName"), f.get("addCABean.assessmentYear"), f.get("addCABean.membershipNumber")
    if f.get("captchaCode", "").upper() != s.get("captcha"):
        return form(h, "addCAAction", '<div errorFor="addCAAction_captchaCode">Invalid Code</div>', s)
    if pan != s["pan"] or mn not in cas():
        return form(h, "addCAAction", '<div id="actionErrors">Invalid details.</div>', s)
    old = assigned(pan, fm, yr)
    if old and old != mn:
        s["pending"] = (pan, fm, yr, mn)
        return form(h, "addCAAction", f'<div id="actionErrors">{cas()[old][1]} is the CA assigned for {fm} of {yr}. Would you like to proceed with the change?</div>', s)
    LINKS[(pan, fm, yr)] = mn
    form(h, "addCAResult", f'<div class="success">{cas()[mn][1]} has been added as your CA for {fm} of {yr}.</div>', s)


def ca_change(h, f, s):
    p = s.pop("pending", None)
    if not p or f.get("membershipNumber") != p[3] or f.get("captchaCode", "").upper() != s.get("captcha"):
        return form(h, "addCAResult", '<div class="error">Invalid request.</div>', s)
    LINKS[p[:3]] = p[3]
    form(h, "addCAResult", f'<div class="success">{cas()[p[3]][1]} has been added as your CA for {p[1]} of {p[2]}.</div>', s)


def logout(h, f, s):
    SESSIONS.pop(h.sid, None)
    h.reply(200, "<html><body>You have been logged out.</body></html>")


# path -> (handler, needs a session, the requestId must be the session's)
GET = {"/e-Filing/CreateCaptcha.do": (captcha, True, False),
       "/e-Filing/OnlineZalverix/GenerateAadhaarOtpZalverix.html": (otp, True, True),
       "/e-Filing/OnlineZalverix/AadhaarSubmitOtpZalverix.html": (otp, True, True),
       "/e-Filing/MyAccount/ViewReturnsFormsLink.html": (returns_link, True, True),
       "/e-Filing/MyAccount/ViewMyDetails.html": (itrv, True, True),
       "/e-Filing/MyAccount/View26AS.html": (view26as, True, True),
       "/e-Filing/MyAccount/addCALink.html": (ca_link, True, True),
       "/e-Filing/MyAccount/getCADetail.html": (ca_detail, True, True),
       "/e-Filing/Logout.html": (logout, False, False),
       "/serv/tapn/view26AS.xhtml": (traces_page, True, False),
       "/serv/TDS26ASServlet": (form26as, True, False),
       "/serv/tapn/srv/TDS26ASServlet": (form26as, True, False)}
POST = {"/e-Filing/UserLogin/Login": (login, False, False),
        "/e-Filing/MyAccount/UploadReturnWithOptedEVerification.html": (upload, True, True),
        "/e-Filing/MyAccount/ViewReturnsFormsPage.html": (returns_page, True, True),
        "/e-Filing/MyAccount/addCAAction.html": (ca_add, True, True),
        "/e-Filing/MyAccount/addFormLinkCA.html": (ca_change, True, True),
        "/serv/view26AS.xhtml": (traces_login, True, False)}


class Handler(BaseHTTPRequestHandler):
    def reply(self, code, body, ctype="text/html; charset=utf-8", headers={}):
        body = body.encode("utf-8") if isinstance(body, str) else body
        self.send_response(code)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(body)))
        for k, v in headers.items():
            self.send_header(k, v)
        self.end_headers()
        self.wfile.write(body)

    def serve(self, table, f):
        path = urllib.parse.urlsplit(self.path).path
        self.sid = dict(c.strip().split("=", 1) for c in self.headers.get("Cookie", "").split(";") if "=" in c).get("JSESSIONID")
        s = SESSIONS.get(self.sid)
        if path in table:
            fn, session, rid = table[path]
            if session and not s or rid and (f.get("ID") or f.get("requestId")) != s["id"]:
                return page(self, LOGIN, "Session expired. Please login again.")
            fn(self, f, s)
        elif table is GET and os.path.isfile(os.path.join(HERE, "pages", path.lstrip("/"))) and ".." not in path:
            page(self, path, s=s)
        else:
            self.reply(404, "not found")

    def do_GET(self):
        self.serve(GET, {k: v[0] for k, v in urllib.parse.parse_qs(urllib.parse.urlsplit(self.path).query).items()})

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        ctype = self.headers.get("Content-Type", "")
        if ctype.startswith("multipart/"):
            msg = BytesParser(policy=policy.HTTP).parsebytes(b"Content-Type: " + ctype.encode() + b"\r\n\r\n" + body)
            f = {p.get_param("name", header="content-disposition"): p.get_payload(decode=True) if p.get_filename() else p.get_content()
                 for p in msg.iter_parts()}
        else:
            f = {k: v[0] for k, v in urllib.parse.parse_qs(body.decode("utf-8")).items()}
        self.serve(POST, f)


if __name__ == "__main__":
    ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1]) if len(sys.argv) > 1 else 8010), Handler).serve_forever()
