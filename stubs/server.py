#!/usr/bin/env python3
"""Stand-in for the licence and support server that http_root and http_handler name.

It refuses every licence request: each GET and HEAD (validation file, user log, program
updates) gets 403. Each file POSTed to http_upload.aspx is stored under STORE/<cid header>/
and answered with 200. Every request is logged.
Usage: server.py CERT KEY STORE LOG [PORT]
"""
import email.parser
import email.policy
import http.server
import os
import ssl
import sys

cert, key, store, log = sys.argv[1:5]
port = int(sys.argv[5]) if len(sys.argv) > 5 else 443


class Handler(http.server.BaseHTTPRequestHandler):
    def log_message(self, fmt, *args):
        with open(log, "a") as f:
            f.write("%s cid=%s %s\n" % (self.log_date_time_string(), self.headers.get("cid"), fmt % args))

    def answer(self, code):
        self.send_response(code)
        self.send_header("Content-Length", "0")
        self.end_headers()

    def do_GET(self):
        self.answer(403)

    do_HEAD = do_GET

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        if not self.path.endswith("/http_upload.aspx"):
            return self.answer(403)
        head = "Content-Type: %s\r\n\r\n" % self.headers.get("Content-Type", "")
        form = email.parser.BytesParser(policy=email.policy.HTTP).parsebytes(head.encode() + body)
        folder = os.path.join(store, os.path.basename(self.headers.get("cid", "")) or "_")
        os.makedirs(folder, exist_ok=True)
        for part in form.iter_parts():
            if part.get_param("name", header="content-disposition") == "file":
                with open(os.path.join(folder, os.path.basename(part.get_filename())), "wb") as f:
                    f.write(part.get_payload(decode=True))
        self.answer(200)


server = http.server.ThreadingHTTPServer(("127.0.0.1", port), Handler)
context = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
context.load_cert_chain(cert, key)
server.socket = context.wrap_socket(server.socket, server_side=True)
server.serve_forever()
