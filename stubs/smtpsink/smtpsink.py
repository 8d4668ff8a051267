#!/usr/bin/env python3
"""Stand-in for an SMTP server: a small SMTP sink on 127.0.0.1 that stores each mail it receives as a
file (<folder>/<time>-<n>.eml, the message as sent, headed by Return-Path and X-Rcpt-To lines).
EHLO/HELO, AUTH PLAIN and LOGIN (any credentials are accepted), MAIL, RCPT, DATA, RSET, NOOP, QUIT;
no TLS.

    python3 smtpsink.py PORT FOLDER
"""
import os
import socketserver
import sys
import threading
import time

FOLDER = "."
COUNTER = iter(range(1, 1 << 62))
LOCK = threading.Lock()


class Session(socketserver.StreamRequestHandler):
    def reply(self, line):
        self.wfile.write((line + "\r\n").encode("ascii"))

    def handle(self):
        self.reply("220 127.0.0.1 SMTP sink ready")
        sender, rcpts = None, []
        while True:
            raw = self.rfile.readline()
            if not raw:
                return
            line = raw.decode("utf-8", "replace").rstrip("\r\n")
            verb, _, arg = line.partition(" ")
            verb = verb.upper()
            if verb == "EHLO":
                self.wfile.write(b"250-127.0.0.1\r\n250-AUTH PLAIN LOGIN\r\n250-8BITMIME\r\n250 SIZE 52428800\r\n")
            elif verb == "HELO":
                self.reply("250 127.0.0.1")
            elif verb == "AUTH":
                mech, _, initial = arg.partition(" ")
                mech = mech.upper()
                if mech == "PLAIN" and not initial:
                    self.reply("334 ")
                    self.rfile.readline()
                elif mech == "LOGIN":
                    if not initial:
                        self.reply("334 VXNlcm5hbWU6")
                        self.rfile.readline()
                    self.reply("334 UGFzc3dvcmQ6")
                    self.rfile.readline()
                elif mech != "PLAIN":
                    self.reply("504 Unrecognized authentication type")
                    continue
                self.reply("235 Authentication successful")
            elif verb == "MAIL" and arg.upper().startswith("FROM:"):
                sender, rcpts = arg[5:].strip().split(" ")[0], []
                self.reply("250 OK")
            elif verb == "RCPT" and arg.upper().startswith("TO:"):
                if sender is None:
                    self.reply("503 MAIL first")
                    continue
                rcpts.append(arg[3:].strip())
                self.reply("250 OK")
            elif verb == "DATA":
                if not rcpts:
                    self.reply("503 RCPT first")
                    continue
                self.reply("354 End data with <CR><LF>.<CR><LF>")
                lines = []
                while True:
                    d = self.rfile.readline()
                    if not d or d in (b".\r\n", b".\n"):
                        break
                    lines.append(d[1:] if d.startswith(b"..") else d)
                self.store(sender, rcpts, b"".join(lines))
                sender, rcpts = None, []
                self.reply("250 OK: queued")
            elif verb == "RSET":
                sender, rcpts = None, []
                self.reply("250 OK")
            elif verb == "NOOP":
                self.reply("250 OK")
            elif verb == "QUIT":
                self.reply("221 Bye")
                return
            else:
                self.reply("502 Command not implemented")

    def store(self, sender, rcpts, body):
        with LOCK:
            name = "%s-%06d.eml" % (time.strftime("%Y%m%d-%H%M%S"), next(COUNTER))
        head = "Return-Path: %s\r\nX-Rcpt-To: %s\r\n" % (sender, ", ".join(rcpts))
        tmp = os.path.join(FOLDER, name + ".tmp")
        with open(tmp, "wb") as f:
            f.write(head.encode("utf-8") + body)
        os.replace(tmp, os.path.join(FOLDER, name))


class Server(socketserver.ThreadingTCPServer):
    allow_reuse_address = True
    daemon_threads = True


if __name__ == "__main__":
    if len(sys.argv) != 3:
        sys.exit(__doc__)
    FOLDER = sys.argv[2]
    os.makedirs(FOLDER, exist_ok=True)
    with Server(("127.0.0.1", int(sys.argv[1])), Session) as server:
        server.serve_forever()
