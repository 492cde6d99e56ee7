#!/usr/bin/env python3
# Stand-in for the Primo update service that 011_PrimoUpdater calls (its address is UpdateUrl in
# the program's app.config). Usage: update.py PORT FOLDER
# Serves FOLDER as it is (update/verfile.txt, the installer, update/news/list.txt and the images)
# and answers GET /update/contract?cliente=CODE with <contratto cliente="CODE" pagato="no"/>: the
# maintenance contract is "not paid" unless a caller's own POST to the same address with the body
# "si" (or "no") sets it; nothing else does.
import functools, sys, urllib.parse
from http.server import SimpleHTTPRequestHandler, ThreadingHTTPServer
from xml.sax.saxutils import quoteattr

paid = {}


class Handler(SimpleHTTPRequestHandler):
    def contract(self):
        url = urllib.parse.urlsplit(self.path)
        if url.path != '/update/contract':
            return None
        return urllib.parse.parse_qs(url.query).get('cliente', [''])[0]

    def do_GET(self):
        code = self.contract()
        if code is None:
            return super().do_GET()
        body = ('<contratto cliente=%s pagato="%s"/>' % (quoteattr(code), 'si' if paid.get(code) else 'no')).encode()
        self.send_response(200)
        self.send_header('Content-Type', 'text/xml')
        self.send_header('Content-Length', str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def do_POST(self):
        code = self.contract()
        data = self.rfile.read(int(self.headers.get('Content-Length') or 0)).decode().strip()
        if code is None or data not in ('si', 'no'):
            return self.send_error(400)
        paid[code] = data == 'si'
        self.send_response(204)
        self.end_headers()


if __name__ == '__main__':
    handler = functools.partial(Handler, directory=sys.argv[2])
    ThreadingHTTPServer(('127.0.0.1', int(sys.argv[1])), handler).serve_forever()
