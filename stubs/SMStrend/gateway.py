#!/usr/bin/env python3
"""Stand-in for the SMStrend SMS gateway, which is an outside service. Usage: gateway.py PORT
ACCOUNTS. ACCOUNTS (JSON) gives {user: {"pwd": password, "credits": {"GOLD_PLUS": n, "FOREIGN": n}}}.
The server keeps the accounts' credits, the sessions and the messages it is sent with the state of
each recipient, in memory. A bad login is refused (401); a send that needs more credits than the
account has is refused (402) and sends nothing; each valid recipient costs one credit per 160
characters. An SMS scheduled later stays Accepted until its time, and can be removed until then
(its credits come back). Listens on 127.0.0.1 only."""
import json, math, re, secrets, sys, threading
from datetime import datetime
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs

lock = threading.Lock()
accounts = json.load(open(sys.argv[2], encoding="utf-8"))
sessions, messages = {}, []  # messages: {user, order_id, recipient, at, state, cost}
CREDIT_OF = {"GOLD_PLUS": "GOLD_PLUS", "SILVER": "SILVER"}


def refresh():
    now = datetime.now()
    for m in messages:
        if m["state"] == "Accepted" and m["at"] <= now:
            m["state"] = "Delivered"


class Handler(BaseHTTPRequestHandler):
    def do_POST(self):
        form = {k: v[0] for k, v in parse_qs(self.rfile.read(int(self.headers.get("Content-Length", 0))).decode("utf-8"),
                                               keep_blank_values=True).items()}
        with lock:
            code, body = self.act(self.path.strip("/"), form)
        data = body.encode("utf-8")
        self.send_response(code)
        self.send_header("Content-Type", "text/plain; charset=utf-8")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def act(self, action, form):
        if action == "login":
            acc = accounts.get(form.get("user", ""))
            if acc is None or acc.get("pwd") != form.get("pwd"):
                return 401, "Invalid login"
            token = secrets.token_hex(8)
            sessions[token] = form["user"]
            return 200, token
        user = sessions.get(form.get("session", ""))
        if user is None:
            return 401, "Not logged in"
        credits = accounts[user].setdefault("credits", {})
        refresh()
        if action == "credits":
            return 200, "".join("%s\t%d\n" % kv for kv in credits.items())
        if action == "send":
            kind = CREDIT_OF.get(form.get("type"), "GOLD_PLUS")
            at = datetime.strptime(form["scheduled"], "%Y-%m-%dT%H:%M:%S")
            parts = max(1, math.ceil(len(form.get("message", "")) / 160))
            rcpts = [r for r in form.get("recipients", "").split(",") if r]
            valid = [r for r in rcpts if re.fullmatch(r"\+?\d{6,15}", r)]
            if len(valid) * parts > credits.get(kind, 0):
                return 402, "Not enough credit"
            credits[kind] = credits.get(kind, 0) - len(valid) * parts
            for r in rcpts:
                state = "InvalidDestinationPhoneNumber" if r not in valid else ("Accepted" if at > datetime.now() else "Delivered")
                messages.append({"user": user, "order_id": form.get("order_id", ""), "recipient": r, "at": at,
                                 "state": state, "cost": parts if r in valid else 0, "kind": kind})
            return 200, str(len(valid))
        mine = [m for m in messages if m["user"] == user and m["order_id"] == form.get("order_id")]
        if action == "status":
            return 200, "".join("%s\t%s\n" % (m["recipient"], m["state"]) for m in mine)
        if action == "remove":
            pending = [m for m in mine if m["state"] == "Accepted"]
            for m in pending:
                messages.remove(m)
                credits[m["kind"]] = credits.get(m["kind"], 0) + m["cost"]
            return 200, "true" if pending else "false"
        if action == "logout":
            sessions.pop(form["session"], None)
            return 200, "ok"
        return 404, "Unknown action"

    def log_message(self, *args):
        pass


ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Handler).serve_forever()
