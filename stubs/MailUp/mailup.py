#!/usr/bin/env python3
"""Stand-in for the MailUp e-mail marketing service (its OAuth2 token endpoint and console REST API),
which can't be had here. Usage: mailup.py PORT DATAFILE. The data file (JSON) gives the accounts
{"Accounts": {user: password}}, the lists {"Lists": [{"idList", "Name"}]} and the messages already
in them {"Messages": [{"idList", "Subject", "Content"}]} (templates have a subject starting "#|").
The server keeps in memory the groups, recipients, imports, messages and sendings it is sent and
answers from them. Listens on 127.0.0.1 only."""
import json, re, secrets, sys, threading
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlsplit

lock = threading.Lock()
data = json.load(open(sys.argv[2], encoding="utf-8"))
accounts = data.get("Accounts", {})
lists = {l["idList"]: l for l in data.get("Lists", [])}
messages = {}
for m in data.get("Messages", []):
    messages[len(messages) + 1] = dict(m, idMessage=len(messages) + 1)
groups, recipients, imports, tokens = {}, {}, {}, set()
counter = {"group": 0, "import": 0}


def items(seq):
    seq = list(seq)
    return {"Items": seq, "IsPaginated": False, "PageNumber": 0, "PageSize": len(seq), "Skipped": 0, "TotalElementsCount": len(seq)}


class Handler(BaseHTTPRequestHandler):
    def answer(self, code, body, ctype="application/json"):
        raw = (body if isinstance(body, str) else json.dumps(body)).encode("utf-8")
        self.send_response(code)
        self.send_header("Content-Type", ctype + "; charset=utf-8")
        self.send_header("Content-Length", str(len(raw)))
        self.end_headers()
        self.wfile.write(raw)

    def error(self, code, text):
        self.answer(code, {"ErrorCode": str(code), "ErrorDescription": text, "ErrorName": "Error"})

    def body(self):
        n = int(self.headers.get("Content-Length") or 0)
        return self.rfile.read(n).decode("utf-8") if n else ""

    def handle_any(self, verb):
        url = urlsplit(self.path)
        path, body = url.path.rstrip("/"), self.body()
        if verb == "POST" and path.lower().endswith("/oauth/token"):
            f = {k: v[0] for k, v in parse_qs(body).items()}
            if f.get("grant_type") != "password" or accounts.get(f.get("username")) != f.get("password") or "password" not in f:
                return self.answer(400, {"error": "invalid_grant", "error_description": "wrong username or password"})
            token = secrets.token_hex(16)
            tokens.add(token)
            return self.answer(200, {"access_token": token, "refresh_token": secrets.token_hex(16), "expires_in": 3600})
        if path.lower().startswith("/console") and verb == "GET":
            return self.answer(200, "<html><body><h1>MailUp console (stand-in)</h1></body></html>", "text/html")
        auth = self.headers.get("Authorization", "")
        if not auth.startswith("Bearer ") or auth[7:] not in tokens:
            return self.error(401, "Unauthorized")
        with lock:
            return self.console(verb, path, url.query, body)

    def console(self, verb, path, query, body):
        p = path.split("/")[1:]  # e.g. ['API', 'v1.1', 'Rest', 'ConsoleService.svc', 'Console', 'List', '1', 'Groups']
        if "Console" not in p:
            return self.error(404, "Not found")
        p = p[p.index("Console"):]
        key = "/".join(x if not x.isdigit() else "#" for x in p)
        ids = [int(x) for x in p if x.isdigit()]
        if verb == "GET" and key == "Console/User/Lists":
            return self.answer(200, items({"idList": l["idList"], "Name": l["Name"]} for l in lists.values()))
        if verb == "GET" and key == "Console/List":
            name = re.search(r"Name==(?:%27|')(.*?)(?:%27|')", query)
            found = [l for l in lists.values() if not name or l["Name"] == name.group(1)]
            return self.answer(200, items({"IdList": l["idList"], "Name": l["Name"]} for l in sorted(found, key=lambda l: -l["idList"])))
        if ids and len(p) > 1 and p[1] == "List" and ids[0] not in lists:
            return self.error(404, "List not found")
        if verb == "GET" and key == "Console/List/#/Groups":
            return self.answer(200, items({k: g[k] for k in ("idGroup", "idList", "Name", "Notes", "Deletable")} for g in groups.values() if g["idList"] == ids[0]))
        if verb == "POST" and key == "Console/List/#/Group":
            g = json.loads(body)
            counter["group"] += 1
            groups[counter["group"]] = {"idGroup": counter["group"], "idList": ids[0], "Name": g.get("Name", ""), "Notes": g.get("Notes", ""), "Deletable": g.get("Deletable", True), "Recipients": []}
            return self.answer(200, {k: v for k, v in groups[counter["group"]].items() if k != "Recipients"})
        if verb == "DELETE" and key == "Console/List/#/Group/#":
            if groups.pop(ids[1], None) is None:
                return self.error(404, "Group not found")
            return self.answer(200, "")
        if verb == "GET" and key == "Console/Recipient/DynamicFields":
            return self.answer(200, items([{"Description": "FirstName", "Id": 1}, {"Description": "LastName", "Id": 2}, {"Description": "Company", "Id": 3}]))
        if key.startswith("Console/Group/#") and ids[0] not in groups:
            return self.error(404, "Group not found")
        if verb == "POST" and key == "Console/Group/#/Recipients":
            added = []
            for r in json.loads(body):
                email = r["Email"].strip().lower()
                rec = recipients.setdefault(email, {"idRecipient": len(recipients) + 1, "Email": r["Email"].strip()})
                rec.update(Name=r.get("Name", ""), Fields=r.get("Fields", []))
                if rec["idRecipient"] not in groups[ids[0]]["Recipients"]:
                    groups[ids[0]]["Recipients"].append(rec["idRecipient"])
                added.append(rec["idRecipient"])
            counter["import"] += 1
            imports[counter["import"]] = {"idImport": counter["import"], "Completed": True, "CreatedRecipients": len(added), "idGroup": ids[0]}
            return self.answer(200, str(counter["import"]))
        if verb == "GET" and key == "Console/Import/#":
            return self.answer(200, imports[ids[0]]) if ids[0] in imports else self.error(404, "Import not found")
        if verb == "GET" and key == "Console/Group/#/Recipients":
            byid = {r["idRecipient"]: r for r in recipients.values()}
            return self.answer(200, items(byid[i] for i in groups[ids[0]]["Recipients"]))
        if verb == "GET" and key == "Console/List/#/Emails":
            return self.answer(200, items({k: v for k, v in m.items() if k != "Content"} for m in messages.values() if m["idList"] == ids[0]))
        if verb == "POST" and key == "Console/List/#/Email":
            m = json.loads(body)
            n = max(messages, default=0) + 1
            messages[n] = dict(m, idMessage=n, idList=ids[0], Sendings=[], Visibility=False)
            return self.answer(200, {"idMessage": n, "Subject": m.get("Subject", ""), "idList": ids[0]})
        if len(ids) > 1 and key.startswith("Console/List/#/Email/#") and (ids[1] not in messages or messages[ids[1]]["idList"] != ids[0]):
            return self.error(404, "Message not found")
        if verb == "GET" and key == "Console/List/#/Email/#":
            return self.answer(200, messages[ids[1]])
        if verb == "PUT" and key == "Console/List/#/Email/#/OnlineVisibility":
            messages[ids[1]]["Visibility"] = json.loads(body or "false")
            return self.answer(200, "")
        if verb == "POST" and key == "Console/Group/#/Email/#/Send":
            if ids[1] not in messages:
                return self.error(404, "Message not found")
            byid = {r["idRecipient"]: r for r in recipients.values()}
            sent = [byid[i]["Email"] for i in groups[ids[0]]["Recipients"]]
            messages[ids[1]].setdefault("Sendings", []).append({"idGroup": ids[0], "Recipients": sent})
            return self.answer(200, {"Sent": len(sent), "idMessage": ids[1], "InvalidRecipients": [], "UnprocessedRecipients": []})
        if verb == "POST" and key == "Console/Authentication/SingleSignOn":
            return self.answer(200, {"Link": {"href": "http://%s:%d/console/sso" % self.server.server_address[:2]}})
        return self.error(404, "Not found")

    def do_GET(self): self.handle_any("GET")
    def do_POST(self): self.handle_any("POST")
    def do_PUT(self): self.handle_any("PUT")
    def do_DELETE(self): self.handle_any("DELETE")


if __name__ == "__main__":
    server = ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Handler)
    print("MailUp stand-in on 127.0.0.1:%d" % server.server_address[1], flush=True)
    server.serve_forever()
