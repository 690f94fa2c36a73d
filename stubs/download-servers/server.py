#!/usr/bin/env python3
"""Stand-in for the vendor's download servers (and the hosts that the service's internet check
opens), which these machines cannot reach. A small HTTP proxy-style server: the service reaches
it through the http_proxy setting, so that a request arrives as `GET http://host/path`. It serves
ROOT/<host>/<path>: a file gives its bytes, a folder an empty answer (the host answers), and
anything else an empty 404.

    python3 server.py ROOT PORT
"""
import os
import sys
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import unquote, urlsplit


class Handler(BaseHTTPRequestHandler):
    def do_GET(self):
        url = urlsplit(self.path)
        host = url.hostname or self.headers.get("Host", "").split(":")[0]
        parts = [p for p in unquote(url.path).split("/") if p not in ("", ".", "..")]
        path = os.path.join(sys.argv[1], host, *parts)
        status, body = 200, b""
        if os.path.isfile(path):
            with open(path, "rb") as f:
                body = f.read()
        elif not host or not os.path.isdir(path):
            status = 404
        self.send_response(status)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)


if __name__ == "__main__":
    ThreadingHTTPServer(("127.0.0.1", int(sys.argv[2])), Handler).serve_forever()
