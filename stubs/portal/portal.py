#!/usr/bin/env python3
"""Stands in for the tax department's e-filing portal (used by 010's login filler): a local HTTP server
on 127.0.0.1 (port: first argument, default 8010). GET serves the pages under pages/ (query ignored),
with {captcha} and {captchaId} filled in; POST goes to the handler named in POST below.
Users: users.txt beside this file, one `PAN|password|dd/mm/yyyy` a line.
Add an endpoint: a function (handler, form dict) -> None, listed in POST under its path."""
import html, os, random, string, sys, urllib.parse
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

HERE = os.path.dirname(os.path.abspath(__file__))
CAPTCHAS = {}  # captchaId -> the 6 characters shown on that login page


def page(h, path, message=""):
    cid = str(random.getrandbits(32))
    CAPTCHAS[cid] = "".join(random.choices(string.ascii_uppercase + string.digits, k=6))
    text = open(os.path.join(HERE, "pages", path.lstrip("/")), encoding="utf-8").read()
    h.reply(200, text.replace("{captcha}", CAPTCHAS[cid]).replace("{captchaId}", cid).replace("{message}", html.escape(message)))


def login(h, f):
    users = [l.strip().split("|") for l in open(os.path.join(HERE, "users.txt"), encoding="utf-8") if "|" in l]
    if CAPTCHAS.pop(f.get("captchaId", ""), None) != f.get("captchaCode", "").upper():
        return page(h, "/e-Filing/UserLogin/LoginHome.html", "Invalid captcha")
    if [f.get("userName", "").upper(), f.get("password", ""), f.get("dateField", "")] not in users:
        return page(h, "/e-Filing/UserLogin/LoginHome.html", "Invalid PAN, password or date of birth")
    h.send_response(303)
    h.send_header("Location", "/e-Filing/MyAccount/UploadReturn.html")
    h.end_headers()


POST = {"/e-Filing/UserLogin/Login": login}


class Handler(BaseHTTPRequestHandler):
    def reply(self, code, text):
        body = text.encode("utf-8")
        self.send_response(code)
        self.send_header("Content-Type", "text/html; charset=utf-8")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def do_GET(self):
        path = urllib.parse.urlsplit(self.path).path
        if os.path.isfile(os.path.join(HERE, "pages", path.lstrip("/"))) and ".." not in path:
            page(self, path)
        else:
            self.reply(404, "not found")

    def do_POST(self):
        path = urllib.parse.urlsplit(self.path).path
        body = self.rfile.read(int(self.headers.get("Content-Length", 0))).decode("utf-8")
        form = {k: v[0] for k, v in urllib.parse.parse_qs(body).items()}
        POST[path](self, form) if path in POST else self.reply(404, "not found")


if __name__ == "__main__":
    ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1]) if len(sys.argv) > 1 else 8010), Handler).serve_forever()
