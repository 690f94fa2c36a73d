#!/usr/bin/env python3
"""Stand-in for the two SOAP web services that 001_AutoUpdate's clients call, wsSCIM and
wsControle, whose servers these machines lack. It answers SOAP 1.1 document/literal calls on
localhost at /wsSCIM/Service1.asmx and /wsControle/Service1.asmx, working from a data folder
(default: data/ beside this file):

    wsSCIM/versao.txt               versao: its text
    wsSCIM/scripts/<N>.<ext>        UltimoScript: the highest N; BuscaAtualizacao(NroScript): its bytes
    wsSCIM/tabelas/<yyyy-mm-dd>.<ext>  UltimoSinc(vData): the date (dd/mm/yyyy) of the newest file dated
                                    after vData; SincronizaTabelas(UltimaData): that file's bytes
    wsSCIM/usuarios.txt             RecuperaUsuarioArroba(LoginCriptografado): lines "login;user"
    wsControle/timeline_geral.txt, timeline_modulos.txt, timeline_sistemas.txt
                                    TimeLineG, TimeLineModulosG, TimeLineSistemasG: their text
    testaconexaoG answers that the connection works. Anything else gets a SOAP fault.

    python3 server.py [DATA] [PORT]      (PORT: 8091)
"""
import base64
import os
import sys
import xml.etree.ElementTree as ET
from datetime import datetime
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from xml.sax.saxutils import escape

DATA = sys.argv[1] if len(sys.argv) > 1 else os.path.join(os.path.dirname(os.path.abspath(__file__)), "data")
SOAP = "http://schemas.xmlsoap.org/soap/envelope/"


def read(service, *path):
    with open(os.path.join(DATA, service, *path), "rb") as f:
        return f.read()


def text(service, name):
    return read(service, name).decode("utf-8").strip()


def numbered(service, folder, key):
    """The files of a folder, by the key that their names (without extension) give."""
    files = {}
    for name in os.listdir(os.path.join(DATA, service, folder)):
        files[key(os.path.splitext(name)[0])] = name
    return files


def scripts():
    return numbered("wsSCIM", "scripts", int)


def newest_table(after):
    since = datetime.strptime(after, "%d/%m/%Y")
    tables = numbered("wsSCIM", "tabelas", lambda stem: datetime.strptime(stem, "%Y-%m-%d"))
    newer = [day for day in tables if day > since]
    return (max(newer), tables[max(newer)]) if newer else (None, None)


def sincroniza(UltimaData):
    day, name = newest_table(UltimaData)
    return read("wsSCIM", "tabelas", name) if day else None


def usuario(LoginCriptografado):
    for line in read("wsSCIM", "usuarios.txt").decode("utf-8").splitlines():
        if line.split(";", 1)[0] == LoginCriptografado:
            return line.split(";", 1)[1]
    return None


OPERATIONS = {
    "wsSCIM": {
        "versao": lambda: text("wsSCIM", "versao.txt"),
        "UltimoScript": lambda: str(max(scripts())),
        "BuscaAtualizacao": lambda NroScript: read("wsSCIM", "scripts", scripts()[int(NroScript)]) if int(NroScript) in scripts() else None,
        "UltimoSinc": lambda vData: newest_table(vData)[0].strftime("%d/%m/%Y") if newest_table(vData)[0] else "",
        "SincronizaTabelas": sincroniza,
        "RecuperaUsuarioArroba": usuario,
    },
    "wsControle": {
        "TimeLineG": lambda: text("wsControle", "timeline_geral.txt"),
        "TimeLineModulosG": lambda: text("wsControle", "timeline_modulos.txt"),
        "TimeLineSistemasG": lambda: text("wsControle", "timeline_sistemas.txt"),
        "testaconexaoG": lambda: "Conexão OK",
    },
}


class Handler(BaseHTTPRequestHandler):
    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        service = self.path.strip("/").split("/")[0]
        try:
            call = ET.fromstring(body).find("{%s}Body" % SOAP)[0]
            name = call.tag.split("}")[-1]
            operation = OPERATIONS.get(service, {}).get(name)
            if operation is None or self.path != "/%s/Service1.asmx" % service:
                raise LookupError("Unknown operation %s at %s" % (name, self.path))
            result = operation(**{arg.tag.split("}")[-1]: arg.text or "" for arg in call})
        except Exception as e:  # every failure goes back as a SOAP fault
            self.answer(500, "<soap:Fault><faultcode>soap:Server</faultcode><faultstring>%s</faultstring></soap:Fault>" % escape(str(e)))
            return
        if isinstance(result, bytes):
            result = base64.b64encode(result).decode("ascii")
        value = "" if result is None else "<%sResult>%s</%sResult>" % (name, escape(result), name)
        self.answer(200, '<%sResponse xmlns="http://tempuri.org/">%s</%sResponse>' % (name, value, name))

    def answer(self, status, content):
        data = ('<?xml version="1.0" encoding="utf-8"?><soap:Envelope xmlns:soap="%s"><soap:Body>%s</soap:Body></soap:Envelope>' % (SOAP, content)).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)


if __name__ == "__main__":
    ThreadingHTTPServer(("127.0.0.1", int(sys.argv[2]) if len(sys.argv) > 2 else 8091), Handler).serve_forever()
