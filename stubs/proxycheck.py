#!/usr/bin/env python3
# Stand-in for the check server www.proxycheck.example and its two pages, xprox.cgi and quickip.cgi.
# Every answer is computed from the request it gets. Listens on 127.0.0.1:80.
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlsplit


class Handler(BaseHTTPRequestHandler):
    def do_GET(self):
        url = urlsplit(self.path)
        addr = self.client_address[0]
        if url.path == "/quickip.cgi":
            body = "IP: %s\n" % addr
        elif url.path == "/xprox.cgi":
            ip = parse_qs(url.query).get("ip", [""])[0]
            hidden = not any(self.headers.get(h) for h in ("Via", "X-Forwarded-For", "Forwarded"))
            body = "HMIP Elite Proxy Test\nELITE: %s\nREMOTE_ADDR: %s<BR>\n" % (
                "YES" if addr != ip and hidden else "NO", addr)
        else:
            self.send_error(404)
            return
        data = body.encode()
        self.send_response(200)
        self.send_header("Content-Type", "text/html")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)


ThreadingHTTPServer(("127.0.0.1", 80), Handler).serve_forever()
