#!/usr/bin/env python3
# Stand-in for the maker's ZENDARIA web service (the server behind 014's ServiceZENDARIA.ZENDARIASoapClient),
# which can't be had. A SOAP 1.1 server on this machine that answers the client's calls:
#   saveFile(fileName, bs)  stores the bytes under the data folder (true when stored)
#   openFile(fileName)      gives the stored bytes back (none when there are none)
#   listFile(comID)         lists the names of the stored files
#   GetKey(...)             always refuses: no key is ever given, the ref values go back as they came
#   ForTest()               answers "OK" (the service is there)
# Start: python3 stubs/ServiceZENDARIA/ZENDARIA.py [--port 8733] [--data DIR]
# The client's address (014_FenveVia/src/app.config) is http://127.0.0.1:8733/ZENDARIA.asmx.
import argparse
import base64
import os
import urllib.parse
import xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from xml.sax.saxutils import escape

SOAP = "http://schemas.xmlsoap.org/soap/envelope/"
TNS = "http://tempuri.org/"
DATA = "."


def _path(name):
    return os.path.join(DATA, urllib.parse.quote(name, safe=""))


def _child(op, name):
    e = op.find("{%s}%s" % (TNS, name))
    if e is None:
        e = op.find(name)
    return "" if e is None or e.text is None else e.text


def _result(op, parts):
    body = "".join("<%s>%s</%s>" % (k, v, k) for k, v in parts)
    return ('<?xml version="1.0" encoding="utf-8"?><s:Envelope xmlns:s="%s"><s:Body>'
            '<%sResponse xmlns="%s">%s</%sResponse></s:Body></s:Envelope>' % (SOAP, op, TNS, body, op))


def answer(op_name, op):
    if op_name == "ForTest":
        return _result(op_name, [("ForTestResult", "OK")])
    if op_name == "GetKey":
        parts = [("GetKeyResult", "NoKey")]
        parts += [(k, escape(_child(op, k))) for k in ("KyHieu", "HID", "HexID", "NgayKetThuc", "LANo")]
        return _result(op_name, parts)
    if op_name == "saveFile":
        with open(_path(_child(op, "fileName")), "wb") as f:
            f.write(base64.b64decode(_child(op, "bs")))
        return _result(op_name, [("saveFileResult", "true")])
    if op_name == "openFile":
        p = _path(_child(op, "fileName"))
        if not os.path.isfile(p):
            return _result(op_name, [])
        with open(p, "rb") as f:
            return _result(op_name, [("openFileResult", base64.b64encode(f.read()).decode())])
    if op_name == "listFile":
        names = sorted(urllib.parse.unquote(n) for n in os.listdir(DATA))
        return _result(op_name, [("listFileResult", "".join("<string>%s</string>" % escape(n) for n in names))])
    return None


class Handler(BaseHTTPRequestHandler):
    def do_POST(self):
        data = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        try:
            body = ET.fromstring(data).find("{%s}Body" % SOAP)
            op = list(body)[0]
            xml = answer(op.tag.split("}")[-1], op)
        except (ET.ParseError, IndexError, AttributeError, ValueError, OSError):
            xml = None
        if xml is None:
            self.send_error(500)
            return
        out = xml.encode("utf-8")
        self.send_response(200)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(out)))
        self.end_headers()
        self.wfile.write(out)


def main():
    global DATA
    a = argparse.ArgumentParser()
    a.add_argument("--port", type=int, default=8733)
    a.add_argument("--data", default=os.path.join(os.path.dirname(os.path.abspath(__file__)), "data"))
    args = a.parse_args()
    DATA = args.data
    os.makedirs(DATA, exist_ok=True)
    ThreadingHTTPServer(("127.0.0.1", args.port), Handler).serve_forever()


if __name__ == "__main__":
    main()
