#!/usr/bin/env python3
# Stand-in for the Primo web service (REST, JSON) that 002_ConnectorFE and 009_PRIMOSyncWebCalendar
# call. The real service is outside and can't be had. Python 3, standard library only.
#   python3 primoweb.py --port N --data DIR     serves on 127.0.0.1:N; prints "primoweb ready on N"
# Licence endpoints always refuse: PUT company/token/primo/{ID}/{machine} answers 403 with
# {"error_msg": ...}, GET company/knock/primo/{ID} answers 401. Nothing makes them pass.
# Paths starting with E-Billing/ are handed to ebilling.py (same folder): handle(method, parts, body, dir).
# Everything else is kept in DIR/store.json (per path, as sent) and answered from it. Events
# (event/primo_desktop_info/primo/{ID}/{ID}/{section}/{primoId}/{webId}) get a web id on POST.
# What web users do is put in through DIR, one JSON file each:
#   DIR/bookings/{ID}/{section}/{webId}.json   a booking as event/primo_desktop_block answers it
#       (LocalEventId = webId, RemoteEventId, StartDateTime, Duration, OperatorCode, ...), with an
#       optional "Change": "Inserted" (default) | "Modified" | "Deleted". event/primo_desktop_sync
#       lists it until the desktop blocks it; rewriting the file lists it again.
#   DIR/customers/{ID}/{name}.json   a new web customer {"IdmUserId": ..., "Info": {...}}, handed
#       once by customer/updates.
#   DIR/registered_company.json      list of registrations served by GET company/registered_company.
import argparse, json, os, sys, threading
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlsplit, unquote

DATA = "."
LOCK = threading.Lock()


class ApiError(Exception):
    def __init__(self, status, msg):
        super().__init__(msg)
        self.status = status


def refuse_licence(method, parts, body):
    if parts[:2] == ["company", "token"]:
        raise ApiError(403, "company not enabled: activation refused")
    if parts[:2] == ["company", "knock"]:
        raise ApiError(401, "company not enabled")
    return None


def ebilling(method, parts, body):
    import ebilling as mod
    return mod.handle(method, parts, body, DATA)


def route(method, parts, body):
    if parts and parts[0] == "E-Billing":
        return ebilling(method, parts[1:], body)
    refuse_licence(method, parts, body)
    with LOCK:
        return store(method, parts, body)


def load():
    f = os.path.join(DATA, "store.json")
    if not os.path.exists(f):
        return {}
    with open(f, encoding="utf-8") as fh:
        return json.load(fh)


def save(st):
    f = os.path.join(DATA, "store.json")
    with open(f + ".tmp", "w", encoding="utf-8") as fh:
        json.dump(st, fh, indent=1)
    os.replace(f + ".tmp", f)


def files(*sub):
    d = os.path.join(DATA, *sub)
    if not os.path.isdir(d):
        return []
    return sorted(os.path.join(d, f) for f in os.listdir(d) if f.endswith(".json"))


def read_json(f):
    with open(f, encoding="utf-8-sig") as fh:
        return json.load(fh)


def stamp(f):
    return "%s@%d" % (os.path.relpath(f, DATA), os.stat(f).st_mtime_ns)


def events(st, method, parts, body):
    # event/primo_desktop_info/primo/{ID}/{ID}/{section}/{primoId}/{webId}
    if len(parts) != 8:
        raise ApiError(400, "bad event path")
    comp, section, primo_id, web_id = parts[3], parts[5], int(parts[6]), int(parts[7])
    evs = st.setdefault("events", {}).setdefault(comp, {})
    if method == "POST" and web_id == 0:
        web_id = max([int(k) for k in evs] + [st.get("next_id", 0)]) + 1
        st["next_id"] = web_id
        evs[str(web_id)] = {"WebEventId": web_id, "PrimoEventId": primo_id, "Section": section, "Event": body}
        return 201, evs[str(web_id)]
    key = str(web_id) if web_id else next((k for k, e in evs.items() if e["PrimoEventId"] == primo_id), None)
    if key not in evs:
        raise ApiError(404, "unknown event %s/%s" % (primo_id, web_id))
    if method == "DELETE":
        return 200, evs.pop(key)
    if method in ("PUT", "POST"):
        if body is None:
            raise ApiError(400, "no JSON body")
        if primo_id:
            evs[key]["PrimoEventId"] = primo_id
        evs[key]["Event"].update(body)
    return 200, evs[key]


def bookings(st, comp, section):
    done = st.setdefault("blocked", [])
    out = {"Inserted": [], "Modified": [], "Deleted": []}
    for f in files("bookings", comp, section):
        if stamp(f) not in done:
            out[read_json(f).get("Change", "Inserted")].append(os.path.basename(f)[:-5])
    out["NextSync"] = {"value": "0"}
    return 200, out


def block(st, comp, section, ids):
    # insert: .../0/{webId}; modify or delete: .../{webId}/0
    web_id = ids[1] if ids[0] == "0" else ids[0]
    f = os.path.join(DATA, "bookings", comp, section, web_id + ".json")
    if not os.path.exists(f):
        raise ApiError(404, "unknown booking " + web_id)
    ev = read_json(f)
    st.setdefault("blocked", []).append(stamp(f))
    evs = st.setdefault("events", {}).setdefault(comp, {})
    if ev.get("Change") == "Deleted":
        evs.pop(web_id, None)
    else:
        primo = int(ev.get("RemoteEventId") or 0)
        evs[web_id] = {"WebEventId": int(web_id), "PrimoEventId": primo, "Section": section, "Event": ev}
    return 200, ev


def new_customers(st, comp):
    done = st.setdefault("customers_sent", [])
    out = []
    for f in files("customers", comp):
        if stamp(f) not in done:
            out.append(read_json(f))
            done.append(stamp(f))
    return 200, {"Customers": out}


def registered(st, method, parts):
    f = os.path.join(DATA, "registered_company.json")
    gone = st.setdefault("registered_deleted", [])
    regs = [r for r in (read_json(f) if os.path.exists(f) else []) if str(r.get("REG_ID")) not in gone]
    if method == "GET" and len(parts) == 2:
        return 200, regs
    if method == "DELETE" and len(parts) >= 3:
        if parts[2] not in [str(r.get("REG_ID")) for r in regs]:
            raise ApiError(404, "unknown registration " + parts[2])
        gone.append(parts[2])
        return 200, {"REG_ID": parts[2]}
    raise ApiError(405, "method not allowed")


def store(method, parts, body):
    st = load()
    key = "/".join(parts)
    p = parts + [""] * 4
    if p[0] == "event" and p[1] == "primo_desktop_info":
        res = events(st, method, parts, body)
    elif p[0] == "event" and p[1] == "primo_desktop_sync" and method == "GET":
        res = bookings(st, p[3], p[5])
    elif p[0] == "event" and p[1] == "primo_desktop_block" and method == "PUT" and len(parts) == 8:
        res = block(st, p[3], p[5], parts[6:])
    elif p[0] == "customer" and p[1] == "updates" and method == "GET":
        res = new_customers(st, p[3])
    elif p[0] == "company" and p[1] == "registered_company":
        res = registered(st, method, parts)
    elif method in ("PUT", "POST"):
        if body is None:
            raise ApiError(400, "no JSON body")
        st[key] = body
        res = 200, body
    elif key not in st:
        raise ApiError(404, "unknown id: " + key)
    elif method == "DELETE":
        res = 200, st.pop(key)
    else:
        res = 200, st[key]
    save(st)
    return res


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def answer(self, status, obj):
        data = b"" if obj is None else json.dumps(obj).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", "application/json; charset=utf-8")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def serve(self):
        try:
            n = int(self.headers.get("Content-Length") or 0)
            raw = self.rfile.read(n).decode("utf-8-sig") if n else ""
            try:
                body = json.loads(raw) if raw.strip() else None
            except ValueError:
                raise ApiError(400, "bad JSON")
            path = urlsplit(self.path).path
            parts = [unquote(p) for p in path.strip("/").split("/") if p]
            status, obj = route(self.command, parts, body)
        except ApiError as e:
            status, obj = e.status, {"error_msg": str(e)}
        except Exception as e:
            status, obj = 500, {"error_msg": "%s: %s" % (type(e).__name__, e)}
        self.answer(status, obj)

    do_GET = do_POST = do_PUT = do_DELETE = serve

    def log_message(self, fmt, *args):
        sys.stderr.write("primoweb: %s\n" % (fmt % args))


def main():
    global DATA
    ap = argparse.ArgumentParser()
    ap.add_argument("--port", type=int, required=True)
    ap.add_argument("--data", required=True)
    a = ap.parse_args()
    DATA = os.path.abspath(a.data)
    os.makedirs(DATA, exist_ok=True)
    sys.path.insert(0, os.path.dirname(os.path.abspath(__file__)))
    srv = ThreadingHTTPServer(("127.0.0.1", a.port), Handler)
    print("primoweb ready on %d" % a.port, flush=True)
    srv.serve_forever()


if __name__ == "__main__":
    main()
