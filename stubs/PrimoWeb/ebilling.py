# E-Billing part of the Primo web service stand-in (stubs/PrimoWeb/primoweb.py hands it every path
# that starts with E-Billing/); it stands in for the service's e-invoicing API used by 002_ConnectorFE.
#   POST E-Billing/info/primo/{ID}/{ID}           stores each invoice of the body's "xml" list under a
#        new Id (BillId = its PrimoHeader.XmlIndex serial, state CreatingXml); answers {"Ids": [...]}
#   GET  E-Billing/updates/primo/{ID}/{ID}/{time} {"NextTimeId": n, "UpdatedBillList": [changes after time]}
#   GET  E-Billing/info/primo/{ID}/{ID}/{Id}      the stored change of that Id with "Json": the invoice
# Kept per company in DIR/ebilling/{ID}/store.json. Put in through the data folder, DIR/ebilling/{ID}/in/:
#   *.json holding a received invoice {"FatturaElettronicaHeader": ..., "FatturaElettronicaBody": ...}
#     becomes a change with State "Received" (or put {"State": "Received", "ExtState": ..., "ExtInfo":
#     {"message": [...]}} for a received invoice in error: its "Json" is then an empty object);
#   *.json holding {"BillId": "<serial>", "State": "Completed", "ExtState": "DELIVERY_RECEIPT_B2B",
#     "ExtInfo": {"message": [...]}, "DeliveryDateTime": "..."} is a state change of a sent invoice
#     (state names: CreatingXml XmlOk ReadyForSdi SendingToSdi WaitingCompletation Completed
#     NoCreditError InvalidXml SentToSdiFailure). Files are taken in name order and renamed *.done.
#   A file named "refused" in DIR/ebilling/{ID}/ makes the POST answer 403 (licence not valid).
import json, os, threading, time

LOCK = threading.Lock()


def _err(status, msg):
    return status, {"error_msg": msg}


def _load(folder):
    path = os.path.join(folder, "store.json")
    if os.path.exists(path):
        with open(path, encoding="utf-8") as f:
            return json.load(f)
    return {"time": 0, "changes": []}


def _save(folder, st):
    with open(os.path.join(folder, "store.json"), "w", encoding="utf-8") as f:
        json.dump(st, f)


def _add(st, company, item, doc):
    st["time"] += 1
    ch = {"Id": str(st["time"]), "GroupId": company, "CompanyId": company, "BillId": None,
          "State": None, "ExtState": None, "ExtInfo": None, "DeliveryDateTime": None,
          "NotDeliveryDateTime": None}
    ch.update(item)
    ch["TimeId"] = st["time"]
    ch["LastChangeTime"] = time.strftime("%Y-%m-%dT%H:%M:%S")
    ch["Doc"] = doc
    st["changes"].append(ch)
    return ch


def _take_inbox(folder, st, company):
    inbox = os.path.join(folder, "in")
    if not os.path.isdir(inbox):
        return
    for name in sorted(os.listdir(inbox)):
        if not name.endswith(".json"):
            continue
        path = os.path.join(inbox, name)
        with open(path, encoding="utf-8-sig") as f:
            obj = json.load(f)
        if "FatturaElettronicaHeader" in obj or "FatturaElettronicaBody" in obj:
            _add(st, company, {"State": "Received"}, obj)
        else:
            bill = obj.get("BillId")
            sent = [c for c in st["changes"] if bill is not None and c["BillId"] == str(bill)]
            item = {k: v for k, v in obj.items() if k != "Json"}
            if bill is not None:
                item["BillId"] = str(bill)
            if sent:
                item["Id"] = sent[-1]["Id"]
            _add(st, company, item, sent[-1]["Doc"] if sent else ({} if item.get("State") == "Received" else None))
        os.rename(path, path + ".done")


def _public(ch, with_doc):
    out = {k: v for k, v in ch.items() if k not in ("Doc", "TimeId")}
    if with_doc:
        out["Json"] = ch["Doc"]
    return out


def handle(method, parts, body, data_dir):
    if len(parts) < 4 or parts[1] != "primo" or parts[0] not in ("info", "updates"):
        return _err(404, "unknown E-Billing path")
    company = parts[2]
    folder = os.path.join(data_dir, "ebilling", company)
    with LOCK:
        os.makedirs(folder, exist_ok=True)
        st = _load(folder)
        _take_inbox(folder, st, company)
        try:
            if parts[0] == "info" and method == "POST" and len(parts) == 4:
                if os.path.exists(os.path.join(folder, "refused")):
                    return _err(403, "licence not valid for e-invoicing")
                if not isinstance(body, dict) or not isinstance(body.get("xml"), list):
                    return _err(400, "invoice JSON with an xml list expected")
                index = (body.get("PrimoHeader") or {}).get("XmlIndex") or []
                ids = []
                for i, doc in enumerate(body["xml"]):
                    bill = str(index[i]) if i < len(index) else None
                    ids.append(_add(st, company, {"BillId": bill, "State": "CreatingXml"}, doc)["Id"])
                return 200, {"Ids": ids}
            if parts[0] == "info" and method == "GET" and len(parts) == 5:
                found = [c for c in st["changes"] if c["Id"] == parts[4]]
                if not found:
                    return _err(404, "unknown invoice id " + parts[4])
                return 200, _public(found[-1], True)
            if parts[0] == "updates" and method == "GET" and len(parts) == 5:
                try:
                    since = int(parts[4])
                except ValueError:
                    return _err(400, "time id must be a number")
                news = [c for c in st["changes"] if c["TimeId"] > since]
                return 200, {"NextTimeId": news[-1]["TimeId"] if news else since,
                             "UpdatedBillList": [_public(c, False) for c in news]}
            return _err(405, "method not allowed here")
        finally:
            _save(folder, st)
