#!/usr/bin/env python3
"""Stand-in for the HTTP proxy that demands a sign-in (the corporate proxy of SYRINORPart and the Updater).

Usage: python3 stubs/proxy/proxy.py PORT USER PASSWORD

Listens on 127.0.0.1:PORT. A request without Basic proxy credentials equal to USER:PASSWORD gets
407 with "Proxy-Authenticate: Basic"; a signed-in request (absolute-URI form, any method) is
relayed to its server and the reply is passed back. Each request is logged on stderr.
Mono sends requests for loopback addresses (127.x, localhost) past any proxy, so a server on this
machine is named by a host under .localhost (http://updates.localhost:8000/...), which this
proxy, as RFC 6761 has it, relays to 127.0.0.1.
"""
import base64
import http.client
import sys
import urllib.parse
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

HOP = {"connection", "keep-alive", "proxy-authenticate", "proxy-authorization", "proxy-connection",
       "te", "trailers", "transfer-encoding", "upgrade"}


class Proxy(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"
    expected = ""

    def relay(self):
        auth = self.headers.get("Proxy-Authorization", "")
        length = int(self.headers.get("Content-Length") or 0)
        body = self.rfile.read(length) if length else None
        if auth != "Basic " + self.expected:
            self.send_response(407)
            self.send_header("Proxy-Authenticate", 'Basic realm="proxy"')
            self.send_header("Content-Length", "0")
            self.end_headers()
            return
        url = urllib.parse.urlsplit(self.path)
        if url.scheme != "http" or not url.hostname:
            self.send_error(400, "absolute http URI expected")
            return
        target = url.path + ("?" + url.query if url.query else "") or "/"
        headers = {k: v for k, v in self.headers.items() if k.lower() not in HOP}
        try:
            host = "127.0.0.1" if url.hostname.endswith(".localhost") else url.hostname
            conn = http.client.HTTPConnection(host, url.port or 80, timeout=30)
            conn.request(self.command, target, body, headers)
            reply = conn.getresponse()
            data = reply.read()
        except OSError as ex:
            self.send_error(502, str(ex))
            return
        self.send_response(reply.status, reply.reason)
        for k, v in reply.getheaders():
            if k.lower() not in HOP and k.lower() != "content-length":
                self.send_header(k, v)
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)
        conn.close()

    do_GET = do_POST = do_PUT = do_DELETE = do_HEAD = relay


def main():
    if len(sys.argv) != 4:
        sys.exit(__doc__)
    port, user, password = int(sys.argv[1]), sys.argv[2], sys.argv[3]
    Proxy.expected = base64.b64encode((user + ":" + password).encode("utf-8")).decode("ascii")
    ThreadingHTTPServer(("127.0.0.1", port), Proxy).serve_forever()


if __name__ == "__main__":
    main()
