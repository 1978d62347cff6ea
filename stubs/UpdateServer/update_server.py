#!/usr/bin/env python3
# Stand-in for the maker's update server (not to be had), written from the calls of 005's quadeVia.mUpdate
# (ConstDefinition.DataETAvn + getData/... and loadFile/...). It serves the version and the files of a folder:
#   ROOT/version.txt   the newest program version (e.g. 1.2.3.4); a program of a lower version is offered ROOT/app
#   ROOT/app/...       program files (updateList, unpacked under PathApp\Update)
#   ROOT/data/...      data files (updateData, unpacked under PathData; a subfolder becomes the file's DirName)
#   ROOT/donGia/X.rar  the unit price set of province X (loadFile/donGia/X/X/rar/<key id>), as it is
# The licence server's calls (postData/khachHangTN/, postData/registerKey/) get its refusal, in the form the program
# reads as the server's answer (never "OK", never a key); any other address is refused.
import argparse, base64, datetime, gzip, io, json, os, sys, zipfile
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlsplit, unquote

ROOT = None
REFUSAL = "Máy chủ bản quyền từ chối đăng ký"


def version_digits(v):
    return int("".join(ch for ch in v if ch.isdigit()) or "0")


def served_version():
    p = os.path.join(ROOT, "version.txt")
    return open(p).read().strip() if os.path.exists(p) else "0"


def file_infos(base):
    """The files under base as the client's ThongTinFileDownload records."""
    out = []
    for d, _, names in os.walk(base):
        rel = os.path.relpath(d, base)
        dirname = "" if rel == "." else "\\" + rel.replace("/", "\\")
        for n in sorted(names):
            stem, ext = os.path.splitext(n)
            t = datetime.datetime.fromtimestamp(os.path.getmtime(os.path.join(d, n)))
            out.append({"DirName": dirname, "FileName": stem, "FileNameSrv": stem, "Extension": ext[1:],
                        "LastWriteTime": t.strftime("%d/%m/%Y %I:%M %p")})
    return out


def packed(obj):
    # mGZip.ZIP's form: gzip data and one trailing zero byte (mGZip.UnZIP reads the size before it), in base64.
    return base64.b64encode(gzip.compress(json.dumps(obj, ensure_ascii=False).encode("utf-8")) + b"\0")


def zipped(path, name):
    buf = io.BytesIO()
    with zipfile.ZipFile(buf, "w", zipfile.ZIP_DEFLATED) as z:
        z.write(path, name)
    return buf.getvalue()


def inside(base, p):
    base = os.path.realpath(base)
    return os.path.realpath(p).startswith(base + os.sep)


class Handler(BaseHTTPRequestHandler):
    def send(self, code, body=b"", ctype="text/plain; charset=utf-8"):
        self.send_response(code)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def do_GET(self):
        parts = [unquote(p) for p in urlsplit(self.path).path.split("/") if p]
        # getData/updateList/<version>/ and getData/updateData/<version>/
        if len(parts) >= 2 and parts[0] == "getData" and parts[1] in ("updateList", "updateData"):
            if parts[1] == "updateList":
                asked = parts[2] if len(parts) > 2 else "0"
                if version_digits(asked) >= version_digits(served_version().replace(".", "")):
                    return self.send(200, b"")
                return self.send(200, packed(file_infos(os.path.join(ROOT, "app"))))
            return self.send(200, packed(file_infos(os.path.join(ROOT, "data"))))
        # loadFile/updateFile/<name>/<ext>/ and loadFile/updateDataFile/<name>/<ext>[/<dir>...]
        if len(parts) >= 4 and parts[0] == "loadFile" and parts[1] in ("updateFile", "updateDataFile"):
            base = os.path.join(ROOT, "app" if parts[1] == "updateFile" else "data")
            name = parts[2] + "." + parts[3]
            p = os.path.join(base, *parts[4:], name)
            if inside(base, p) and os.path.isfile(p):
                return self.send(200, zipped(p, name), "application/zip")
            return self.send(404, b"not found")
        if len(parts) >= 5 and parts[:2] == ["loadFile", "donGia"] and parts[4] == "rar":
            p = os.path.join(ROOT, "donGia", parts[2] + ".rar")
            if inside(ROOT, p) and os.path.isfile(p):
                return self.send(200, open(p, "rb").read(), "application/octet-stream")
            return self.send(404, b"not found")
        self.send(403, b"refused")

    def do_POST(self):
        self.rfile.read(int(self.headers.get("Content-Length") or 0))
        parts = [unquote(p) for p in urlsplit(self.path).path.split("/") if p]
        # The online licence (khachHangTN) shows any answer but "OK"; a key (registerKey) shows what follows "error: ".
        if len(parts) >= 2 and parts[0] == "postData" and parts[1] in ("khachHangTN", "registerKey"):
            return self.send(200, (("error: " if parts[1] == "registerKey" else "") + REFUSAL).encode("utf-8"))
        self.send(403, b"refused")


def main():
    global ROOT
    ap = argparse.ArgumentParser()
    ap.add_argument("--port", type=int, default=8734)
    ap.add_argument("--root", default=os.path.join(os.path.dirname(os.path.abspath(__file__)), "files"))
    a = ap.parse_args()
    ROOT = os.path.abspath(a.root)
    os.makedirs(os.path.join(ROOT, "app"), exist_ok=True)
    os.makedirs(os.path.join(ROOT, "data"), exist_ok=True)
    print("update server on http://127.0.0.1:%d/ serving %s" % (a.port, ROOT), file=sys.stderr)
    ThreadingHTTPServer(("127.0.0.1", a.port), Handler).serve_forever()


if __name__ == "__main__":
    main()
