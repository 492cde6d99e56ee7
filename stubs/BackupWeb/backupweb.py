#!/usr/bin/env python3
"""Stand-in for the backup web service (parse.ashx) that 007_PrimoBackup tells about an extract
it has uploaded by FTP: GET /parse.ashx?FN=<file>&D=1. It records each call (one line per call in
<data>/calls.log) and answers "0" on the first line when <ftp-root>/<file> is there, otherwise
"1" and the reason. Usage: backupweb.py PORT FTP_ROOT DATA_DIR"""
import os
import sys
import time
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlparse, parse_qs

port, ftp_root, data = int(sys.argv[1]), sys.argv[2], sys.argv[3]
os.makedirs(data, exist_ok=True)


class Handler(BaseHTTPRequestHandler):
    def do_GET(self):
        url = urlparse(self.path)
        if url.path.lower() != "/parse.ashx":
            self.send_error(404)
            return
        name = parse_qs(url.query).get("FN", [""])[0]
        with open(os.path.join(data, "calls.log"), "a", encoding="utf-8") as log:
            log.write("%s\t%s\n" % (time.strftime("%Y-%m-%d %H:%M:%S"), name))
        path = os.path.join(ftp_root, os.path.basename(name))
        if name and os.path.isfile(path):
            body = "0\n%s received (%d bytes)\n" % (name, os.path.getsize(path))
        else:
            body = "1\n%s not found on the FTP site\n" % name
        raw = body.encode("utf-8")
        self.send_response(200)
        self.send_header("Content-Type", "text/plain; charset=utf-8")
        self.send_header("Content-Length", str(len(raw)))
        self.end_headers()
        self.wfile.write(raw)

    def log_message(self, *args):
        pass


ThreadingHTTPServer(("127.0.0.1", port), Handler).serve_forever()
