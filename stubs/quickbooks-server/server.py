#!/usr/bin/env python3
"""Stand-in for the two web services the QuickBooks Online plug-in (ixroVel) talks to, on 127.0.0.1:

- the Connect service: /index.php?user_key=K&licence_key=L is the sign-in page (the sign-in itself is a
  plain stand-in: the visit records new OAuth tokens and a company id for K); /fetch.php?user_key=K
  returns them as <connect userkey="K"><service>...</service></connect>;
- the QuickBooks Online API v3: /v3/company/{realm}/query (select * from Account startPosition N
  maxResults M) and /v3/company/{realm}/reports/ProfitAndLoss|BalanceSheet?start_date&end_date, in XML,
  for requests signed with OAuth 1.0a HMAC-SHA1 by the tokens issued here.

Every reply is computed from the ledger file, read again on each request (JSON):
  {"accounts": [{"id": "1", "name": "Checking", "classification": "Asset", "type": "Bank",
                 "subtype": "Checking", "active": true}, ...],
   "entries": [{"date": "2024-01-15", "account": "1", "amount": 1200.0}, ...]}
Amounts are in each account's normal sense (income, expense, asset, liability and equity all positive).
Inactive accounts are left out of the account query but still appear in reports.

  python3 server.py LEDGER.json [--port 8765] [--consumer-secret YOUR_CONSUMER_SECRET] [--quiet]
Prints "listening on http://127.0.0.1:PORT" once ready (port 0 picks a free one).
"""
import argparse, base64, datetime, hashlib, hmac, json, re, secrets, sys
import xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qsl, quote, unquote, urlsplit

NS = "http://schema.intuit.com/finance/v3"
ET.register_namespace("", NS)

PNL = [  # (group, heading, account types); "=" entries are total-only sections
    ("Income", "Income", ["Income"]),
    ("COGS", "Cost of Goods Sold", ["Cost of Goods Sold"]),
    ("=GrossProfit", "Gross Profit", "Income - COGS"),
    ("Expenses", "Expenses", ["Expense"]),
    ("=NetOperatingIncome", "Net Operating Income", "GrossProfit - Expenses"),
    ("OtherIncome", "Other Income", ["Other Income"]),
    ("OtherExpenses", "Other Expenses", ["Other Expense"]),
    ("=NetOtherIncome", "Net Other Income", "OtherIncome - OtherExpenses"),
    ("=NetIncome", "Net Income", "NetOperatingIncome + NetOtherIncome"),
]
BS = [
    ("TotalAssets", "ASSETS", [
        ("CurrentAssets", "Current Assets", [
            ("BankAccounts", "Bank Accounts", ["Bank"]),
            ("AR", "Accounts Receivable", ["Accounts Receivable"]),
            ("OtherCurrentAssets", "Other Current Assets", ["Other Current Asset"])]),
        ("FixedAssets", "Fixed Assets", ["Fixed Asset"]),
        ("OtherAssets", "Other Assets", ["Other Asset"])]),
    ("TotalLiabilitiesAndEquity", "LIABILITIES AND EQUITY", [
        ("Liabilities", "Liabilities", [
            ("CurrentLiabilities", "Current Liabilities", [
                ("AP", "Accounts Payable", ["Accounts Payable"]),
                ("CreditCards", "Credit Cards", ["Credit Card"]),
                ("OtherCurrentLiabilities", "Other Current Liabilities", ["Other Current Liability"])]),
            ("LongTermLiabilities", "Long-Term Liabilities", ["Long Term Liability"])]),
        ("Equity", "Equity", ["Equity"])]),
]
PNL_SIGN = {"Income": 1, "Other Income": 1, "Cost of Goods Sold": -1, "Expense": -1, "Other Expense": -1}


def enc(s):
    return quote(s, safe="-._~")


def money(v):
    return "%.2f" % v


class Ledger:
    def __init__(self, path):
        with open(path, encoding="utf-8") as f:
            data = json.load(f)
        self.accounts = data.get("accounts", [])
        self.entries = [(datetime.date.fromisoformat(e["date"]), str(e["account"]), float(e["amount"]))
                        for e in data.get("entries", [])]

    def sums(self, start, end):
        """Account id -> sum of its entries dated start..end (start None = from the beginning)."""
        out = {}
        for d, acc, amount in self.entries:
            if (start is None or d >= start) and d <= end:
                out[acc] = out.get(acc, 0.0) + amount
        return out

    def net_income(self, start, end):
        sums = self.sums(start, end)
        return sum(PNL_SIGN.get(a["type"], 0) * sums.get(str(a["id"]), 0.0) for a in self.accounts)


def col(parent, value, id=None):
    c = ET.SubElement(parent, "{%s}ColData" % NS, {"value": value})
    if id is not None:
        c.set("id", id)


def data_row(parent, title, value, id=None):
    row = ET.SubElement(parent, "{%s}Row" % NS, {"type": "Data"})
    col(row, title, id)
    col(row, money(value))


def section(parent, group, heading, add_rows):
    """A section with Header, Rows and Summary; add_rows fills Rows and returns (total, any rows)."""
    row = ET.Element("{%s}Row" % NS, {"type": "Section", "group": group})
    col(ET.SubElement(row, "{%s}Header" % NS), heading)
    total, any_rows = add_rows(ET.SubElement(row, "{%s}Rows" % NS))
    summary = ET.SubElement(row, "{%s}Summary" % NS)
    col(summary, "Total " + heading)
    col(summary, money(total))
    if any_rows:
        parent.append(row)
    return total, any_rows


def account_rows(ledger, sums, types):
    def add(rows):
        total, n = 0.0, 0
        for a in ledger.accounts:
            aid = str(a["id"])
            if a["type"] in types and aid in sums:
                data_row(rows, a["name"], sums[aid], aid)
                total += sums[aid]
                n += 1
        return total, n > 0
    return add


def summary_only(parent, group, title, value):
    row = ET.SubElement(parent, "{%s}Row" % NS, {"type": "Section", "group": group})
    summary = ET.SubElement(row, "{%s}Summary" % NS)
    col(summary, title)
    col(summary, money(value))


def report(name, ledger, start, end):
    rep = ET.Element("{%s}Report" % NS)
    rows = ET.SubElement(rep, "{%s}Rows" % NS)
    if name == "ProfitAndLoss":
        sums, totals, present = ledger.sums(start, end), {}, {}
        for group, heading, spec in PNL:
            if group.startswith("="):
                a, op, b = spec.split()
                totals[group[1:]] = totals.get(a, 0.0) + (1 if op == "+" else -1) * totals.get(b, 0.0)
                # Net Other Income stands only when other income or other expenses do.
                if group != "=NetOtherIncome" or present.get("OtherIncome") or present.get("OtherExpenses"):
                    summary_only(rows, group[1:], heading, totals[group[1:]])
            else:
                totals[group], present[group] = section(rows, group, heading, account_rows(ledger, sums, spec))
    elif name == "BalanceSheet":
        sums = ledger.sums(None, end)

        def build(parent, group, heading, spec):
            if group == "Equity":
                def add(r):
                    total, _ = account_rows(ledger, sums, spec)(r)
                    net = ledger.net_income(None, end)
                    data_row(r, "Net Income", net)
                    return total + net, True
                return section(parent, group, heading, add)
            if isinstance(spec[0], str):
                return section(parent, group, heading, account_rows(ledger, sums, spec))
            return section(parent, group, heading,
                           lambda r: (sum(build(r, *s)[0] for s in spec), True))
        for s in BS:
            build(rows, *s)
    else:
        return None
    return rep


class Handler(BaseHTTPRequestHandler):
    def log_message(self, fmt, *args):
        if not self.server.quiet:
            super().log_message(fmt, *args)

    def reply(self, status, body, ctype="application/xml"):
        data = body if isinstance(body, bytes) else body.encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", ctype + "; charset=utf-8")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def fault(self, status, message):
        fault = ET.Element("{%s}IntuitResponse" % NS)
        err = ET.SubElement(ET.SubElement(fault, "{%s}Fault" % NS), "{%s}Error" % NS)
        ET.SubElement(err, "{%s}Message" % NS).text = message
        self.reply(status, ET.tostring(fault, xml_declaration=True, encoding="utf-8"))

    def do_GET(self):
        url = urlsplit(self.path)
        query = parse_qsl(url.query, keep_blank_values=True)
        q = dict(query)
        signins = self.server.signins
        if url.path == "/index.php":
            key = q.get("user_key", "")
            if not key or not q.get("licence_key"):
                return self.reply(400, "<html><body>user_key and licence_key are required</body></html>", "text/html")
            signins[key] = {"accesstoken": secrets.token_hex(16), "accesstokensecret": secrets.token_hex(20),
                            "realm": str(secrets.randbelow(9 * 10**14) + 10**14),
                            "accessdatetime": datetime.datetime.now().isoformat(timespec="seconds")}
            return self.reply(200, "<html><body><h1>Connected</h1><p>QBO company %s is connected for this user key.</p></body></html>"
                              % signins[key]["realm"], "text/html")
        if url.path == "/fetch.php":
            key = q.get("user_key", "")
            root = ET.Element("connect", {"userkey": key})
            if key in signins:
                service = ET.SubElement(root, "service")
                ET.SubElement(service, "name").text = "QBO"
                for field in ("accesstoken", "accesstokensecret", "realm", "accessdatetime"):
                    ET.SubElement(service, field).text = signins[key][field]
            return self.reply(200, ET.tostring(root, xml_declaration=True, encoding="utf-8"))
        m = re.fullmatch(r"/v3/company/([^/]+)/(query|reports/(\w+))", url.path)
        if not m:
            return self.fault(404, "not found: " + url.path)
        error = self.check_oauth(m.group(1), query)
        if error:
            return self.fault(401, error)
        ledger = Ledger(self.server.ledger)
        if m.group(2) == "query":
            qm = re.fullmatch(r"select \* from (\w+)(?: startposition (\d+))?(?: maxresults (\d+))?",
                              q.get("query", "").strip(), re.I)
            if not qm or qm.group(1).lower() != "account":
                return self.fault(400, "unsupported query: " + q.get("query", ""))
            start, count = int(qm.group(2) or 1), int(qm.group(3) or 100)
            active = [a for a in ledger.accounts if a.get("active", True)][start - 1:start - 1 + count]
            resp = ET.Element("{%s}IntuitResponse" % NS)
            qr = ET.SubElement(resp, "{%s}QueryResponse" % NS, {"startPosition": str(start), "maxResults": str(len(active))})
            for a in active:
                acc = ET.SubElement(qr, "{%s}Account" % NS)
                for tag, field in (("Id", "id"), ("Name", "name"), ("Classification", "classification"),
                                   ("AccountType", "type"), ("AccountSubType", "subtype")):
                    if a.get(field):
                        ET.SubElement(acc, "{%s}%s" % (NS, tag)).text = str(a[field])
            return self.reply(200, ET.tostring(resp, xml_declaration=True, encoding="utf-8"))
        try:
            today = datetime.date.today()
            start = parse_date(q.get("start_date")) or datetime.date(today.year, 1, 1)
            end = parse_date(q.get("end_date")) or today
        except ValueError as e:
            return self.fault(400, str(e))
        rep = report(m.group(3), ledger, start, end)
        if rep is None:
            return self.fault(400, "unsupported report: " + m.group(3))
        self.reply(200, ET.tostring(rep, xml_declaration=True, encoding="utf-8"))

    def check_oauth(self, realm, query):
        auth = self.headers.get("Authorization", "")
        if not auth.startswith("OAuth "):
            return "OAuth authorization required"
        params = {k: v.strip('"') for k, v in (p.strip().split("=", 1) for p in auth[6:].split(",") if "=" in p)}
        params = {k: unquote(v) for k, v in params.items()}
        signin = next((s for s in self.server.signins.values() if s["accesstoken"] == params.get("oauth_token")), None)
        if signin is None or signin["realm"] != realm:
            return "unknown token for company " + realm
        pairs = [(k, v) for k, v in params.items() if k != "oauth_signature"] + query
        normalized = "&".join(sorted(enc(k) + "=" + enc(v) for k, v in pairs))
        base = "&".join(("GET", enc("http://" + self.headers.get("Host", "").lower() + urlsplit(self.path).path), enc(normalized)))
        key = enc(self.server.consumer_secret) + "&" + enc(signin["accesstokensecret"])
        expected = base64.b64encode(hmac.new(key.encode(), base.encode(), hashlib.sha1).digest()).decode()
        if not hmac.compare_digest(expected, params.get("oauth_signature", "")):
            return "invalid OAuth signature"
        return None


def parse_date(s):
    if not s:
        return None
    y, m, d = (int(p) for p in s.split("-"))
    return datetime.date(y, m, d)


def main():
    ap = argparse.ArgumentParser(description=__doc__.splitlines()[0])
    ap.add_argument("ledger")
    ap.add_argument("--port", type=int, default=8765)
    ap.add_argument("--consumer-secret", default="YOUR_CONSUMER_SECRET")
    ap.add_argument("--quiet", action="store_true")
    args = ap.parse_args()
    Ledger(args.ledger)  # fail early on a bad ledger
    server = ThreadingHTTPServer(("127.0.0.1", args.port), Handler)
    server.ledger, server.consumer_secret, server.quiet, server.signins = args.ledger, args.consumer_secret, args.quiet, {}
    print("listening on http://127.0.0.1:%d" % server.server_address[1], flush=True)
    try:
        server.serve_forever()
    except KeyboardInterrupt:
        pass


if __name__ == "__main__":
    main()
