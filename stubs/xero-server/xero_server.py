#!/usr/bin/env python3
"""Stand-in for the Xero accounting service (its OAuth 1.0a sign-in and the Accounts, ProfitAndLoss and
BalanceSheet calls of its API), bound to 127.0.0.1. Every reply is computed from a ledger file (JSON, see
ledger.json), read again on each request; the sign-in is a plain stand-in: the authorise page shows the
verification code that the user types into the host (opened by hand as /oauth/Authorize, it serves the latest
request token).

    python3 xero_server.py LEDGER.json [PORT]      (PORT 0 or none: a free port; the first line printed names it)

Ledger: "consumer" {key, secret} of the one registered application; "accounts" [{id, code, name, type, class,
systemAccount?, group?}]; "groups" {group id: heading} (accounts with a group are reported as one grouped row);
"journals" [{date, lines: [{account: code, amount}]}] (debit positive, credit negative); "financialYearStart"
(month, default 1); "failReports": true answers every report call with 503, as the service does when it rate-limits.
"""
import base64, hashlib, hmac, json, secrets, sys, time, urllib.parse
from datetime import date
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from xml.sax.saxutils import escape

CURRENT_YEAR_EARNINGS_ID = "abababab-abab-abab-abab-abababababab"
request_tokens = {}  # token -> {"secret", "verifier"}
access_tokens = {}   # token -> secret


def enc(s):
    return urllib.parse.quote(s, safe="-._~")


def signature(method, url, params, consumer_secret, token_secret):
    pairs = sorted((enc(k), enc(v)) for k, v in params if k != "oauth_signature")
    base = "&".join([method, enc(url), enc("&".join(k + "=" + v for k, v in pairs))])
    key = (enc(consumer_secret) + "&" + enc(token_secret or "")).encode()
    return base64.b64encode(hmac.new(key, base.encode(), hashlib.sha1).digest()).decode()


def money(x):
    return "%.2f" % x


def el(name, value):
    return "<%s>%s</%s>" % (name, escape(value or ""), name)


def cells(title, amount, attrs=()):
    a = "".join("<Attribute>%s%s</Attribute>" % (el("Value", v), el("Id", k)) for k, v in attrs)
    first = "<Cell>%s%s</Cell>" % (el("Value", title), "<Attributes>%s</Attributes>" % a if a else "")
    return "<Cells>%s<Cell>%s</Cell></Cells>" % (first, el("Value", "" if amount is None else money(amount)))


def row(kind, title, amount, attrs=()):
    return "<Row>%s%s</Row>" % (el("RowType", kind), cells(title, amount, attrs))


def section(title, rows):
    return "<Row>%s%s<Rows>%s</Rows></Row>" % (el("RowType", "Section"), el("Title", title), "".join(rows))


class Ledger:
    def __init__(self, path):
        with open(path) as f:
            self.data = json.load(f)
        self.accounts = {a["code"]: a for a in self.data["accounts"]}
        self.groups = self.data.get("groups", {})

    def balances(self, start, end):
        """Sum of the journal lines per account code for start <= date <= end (start None: from the first)."""
        sums = {}
        for j in self.data["journals"]:
            d = date.fromisoformat(j["date"])
            if (start is None or d >= start) and d <= end:
                for line in j["lines"]:
                    sums[line["account"]] = sums.get(line["account"], 0.0) + float(line["amount"])
        return sums

    def report_rows(self, accounts, sums, sign):
        """One row per account with a balance, accounts of one group merged into a grouped row."""
        rows, grouped, total = [], {}, 0.0
        for a in accounts:
            if abs(sums.get(a["code"], 0.0)) < 0.005:
                continue
            amount = sign * sums[a["code"]]
            total += amount
            if a.get("group"):
                grouped[a["group"]] = grouped.get(a["group"], 0.0) + amount
            else:
                rows.append((a["name"], row("Row", a["name"], amount, [("account", a["id"])])))
        for g, amount in grouped.items():
            rows.append((self.groups[g], row("Row", self.groups[g], amount, [("account", g), ("groupID", g)])))
        return [r for _, r in sorted(rows)], total

    def profit(self, sums):
        income = sum(-v for c, v in sums.items() if c in self.accounts and self.accounts[c]["class"] == "REVENUE")
        costs = sum(v for c, v in sums.items() if c in self.accounts and self.accounts[c]["class"] == "EXPENSE")
        return income - costs

    def of(self, cls, types=None, exclude=()):
        return [a for a in self.data["accounts"] if a["class"] == cls
                and (types is None or a["type"] in types) and a["type"] not in exclude]

    def profit_and_loss(self, start, end):
        sums = self.balances(start, end)
        parts = []
        income, t_income = self.report_rows(self.of("REVENUE", exclude=("OTHERINCOME",)), sums, -1)
        costs, t_costs = self.report_rows(self.of("EXPENSE", ("DIRECTCOSTS",)), sums, 1)
        other, t_other = self.report_rows(self.of("REVENUE", ("OTHERINCOME",)), sums, -1)
        expenses, t_expenses = self.report_rows(self.of("EXPENSE", exclude=("DIRECTCOSTS",)), sums, 1)
        parts.append(section("Income", income + [row("SummaryRow", "Total Income", t_income)]))
        parts.append(section("Less Cost of Sales", costs + [row("SummaryRow", "Total Cost of Sales", t_costs)]))
        parts.append(section("", [row("Row", "Gross Profit", t_income - t_costs)]))
        parts.append(section("Plus Other Income", other + [row("SummaryRow", "Total Other Income", t_other)]))
        parts.append(section("Less Operating Expenses", expenses + [row("SummaryRow", "Total Operating Expenses", t_expenses)]))
        parts.append(section("", [row("Row", "Net Profit", t_income - t_costs + t_other - t_expenses)]))
        return self.report("ProfitAndLoss", "Profit and Loss", end, parts)

    def balance_sheet(self, at):
        sums = self.balances(None, at)
        fy_month = int(self.data.get("financialYearStart", 1))
        fy_start = date(at.year if at.month >= fy_month else at.year - 1, fy_month, 1)
        current_year = self.profit(self.balances(fy_start, at))
        earlier = self.profit(sums) - current_year
        for a in self.data["accounts"]:  # earlier years' profit is carried in the retained earnings account
            if a.get("systemAccount") == "RETAINEDEARNINGS":
                sums[a["code"]] = sums.get(a["code"], 0.0) - earlier
        parts = [section("Assets", [])]
        t_assets = 0.0
        for title, types, exclude in (("Bank", ("BANK",), ()), ("Current Assets", None, ("BANK", "FIXED", "NONCURRENT")),
                                      ("Fixed Assets", ("FIXED",), ()), ("Non-current Assets", ("NONCURRENT",), ())):
            rows, total = self.report_rows(self.of("ASSET", types, exclude), sums, 1)
            if rows:
                parts.append(section(title, rows + [row("SummaryRow", "Total " + title, total)]))
                t_assets += total
        parts.append(section("", [row("SummaryRow", "Total Assets", t_assets)]))
        parts.append(section("Liabilities", []))
        t_liabilities = 0.0
        for title, types, exclude in (("Current Liabilities", None, ("TERMLIAB", "NONCURRENT")),
                                      ("Non-current Liabilities", ("TERMLIAB", "NONCURRENT"), ())):
            rows, total = self.report_rows(self.of("LIABILITY", types, exclude), sums, -1)
            if rows:
                parts.append(section(title, rows + [row("SummaryRow", "Total " + title, total)]))
                t_liabilities += total
        parts.append(section("", [row("SummaryRow", "Total Liabilities", t_liabilities)]))
        parts.append(section("", [row("Row", "Net Assets", t_assets - t_liabilities)]))
        equity, t_equity = self.report_rows(self.of("EQUITY"), sums, -1)
        equity.append(row("Row", "Current Year Earnings", current_year, [("account", CURRENT_YEAR_EARNINGS_ID)]))
        parts.append(section("Equity", equity + [row("SummaryRow", "Total Equity", t_equity + current_year)]))
        return self.report("BalanceSheet", "Balance Sheet", at, parts)

    def report(self, report_id, name, at, parts):
        header = "<Row>%s<Cells><Cell><Value /></Cell>%s</Cells></Row>" % (
            el("RowType", "Header"), "<Cell>%s</Cell>" % el("Value", at.strftime("%d %b %Y")))
        return "<Reports><Report>%s%s%s<Rows>%s%s</Rows></Report></Reports>" % (
            el("ReportID", report_id), el("ReportName", name), el("ReportDate", at.strftime("%d %B %Y")),
            header, "".join(parts))

    def accounts_xml(self):
        fields = (("AccountID", "id"), ("Code", "code"), ("Name", "name"), ("Type", "type"), ("Class", "class"),
                  ("SystemAccount", "systemAccount"))
        return "<Accounts>%s</Accounts>" % "".join(
            "<Account>%s%s</Account>" % ("".join(el(x, a.get(k)) for x, k in fields), el("Status", "ACTIVE"))
            for a in self.data["accounts"])


class Handler(BaseHTTPRequestHandler):
    ledger_path = None

    def reply(self, status, body, ctype="text/xml; charset=utf-8"):
        data = body.encode()
        self.send_response(status)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def oauth(self, ledger, token_secret_of):
        """The OAuth parameters of a correctly signed request, or None."""
        header = self.headers.get("Authorization", "")
        if not header.startswith("OAuth "):
            return None
        params = dict((k.strip(), urllib.parse.unquote(v.strip().strip('"')))
                      for k, v in (p.split("=", 1) for p in header[6:].split(",") if "=" in p))
        consumer = ledger.data["consumer"]
        if params.get("oauth_consumer_key") != consumer["key"] or params.get("oauth_signature_method") != "HMAC-SHA1":
            return None
        url = urllib.parse.urlsplit(self.path)
        host = self.headers.get("Host", "127.0.0.1:%d" % self.server.server_port)
        all_params = [(k, v) for k, v in params.items() if k != "realm"] + urllib.parse.parse_qsl(url.query, keep_blank_values=True)
        token_secret = token_secret_of(params.get("oauth_token"))
        if token_secret is False:
            return None
        expected = signature(self.command, "http://%s%s" % (host, url.path), all_params, consumer["secret"], token_secret)
        return params if hmac.compare_digest(expected, params.get("oauth_signature", "")) else None

    def do_GET(self):
        ledger = Ledger(self.ledger_path)
        url = urllib.parse.urlsplit(self.path)
        query = dict(urllib.parse.parse_qsl(url.query))
        refused = "oauth_problem=signature_invalid"
        if url.path == "/oauth/RequestToken":
            if self.oauth(ledger, lambda t: None if t is None else False) is None:
                return self.reply(401, refused, "text/plain")
            token, secret = secrets.token_hex(10), secrets.token_hex(16)
            request_tokens[token] = {"secret": secret, "verifier": None}
            return self.reply(200, "oauth_token=%s&oauth_token_secret=%s&oauth_callback_confirmed=true" % (token, secret), "text/plain")
        if url.path == "/oauth/Authorize":
            # Opened by hand without a token (no browser could be started), it serves the latest request token.
            token = query.get("oauth_token") or next(reversed(request_tokens), None)
            t = request_tokens.get(token)
            if t is None:
                return self.reply(400, "<html><body><p>Unknown or expired request token.</p></body></html>", "text/html")
            t["verifier"] = t["verifier"] or "%06d" % secrets.randbelow(1000000)
            return self.reply(200, "<html><body><h1>Authorise access to %s</h1><p>Enter this code in the application: "
                                   "<b id=\"verifier\">%s</b></p></body></html>" % (escape(ledger.data.get("organisation", "the organisation")), t["verifier"]), "text/html")
        if url.path == "/oauth/AccessToken":
            params = self.oauth(ledger, lambda tok: request_tokens[tok]["secret"] if tok in request_tokens else False)
            t = request_tokens.get(params.get("oauth_token")) if params else None
            if t is None or t["verifier"] is None or params.get("oauth_verifier") != t["verifier"]:
                return self.reply(401, "oauth_problem=token_rejected", "text/plain")
            del request_tokens[params["oauth_token"]]
            token, secret = secrets.token_hex(10), secrets.token_hex(16)
            access_tokens[token] = secret
            return self.reply(200, "oauth_token=%s&oauth_token_secret=%s" % (token, secret), "text/plain")
        if not url.path.startswith("/api.xro/2.0/"):
            return self.reply(404, "<html><body>Not found</body></html>", "text/html")
        if self.oauth(ledger, lambda tok: access_tokens.get(tok, False)) is None:
            return self.reply(401, "oauth_problem=token_rejected", "text/plain")
        resource = url.path[len("/api.xro/2.0/"):]
        try:
            if resource == "Accounts":
                body = ledger.accounts_xml()
            elif resource in ("Reports/ProfitAndLoss", "Reports/BalanceSheet"):
                if ledger.data.get("failReports"):
                    return self.reply(503, "")
                if resource == "Reports/ProfitAndLoss":
                    body = ledger.profit_and_loss(date.fromisoformat(query["fromDate"]), date.fromisoformat(query["toDate"]))
                else:
                    body = ledger.balance_sheet(date.fromisoformat(query["date"]))
            else:
                return self.reply(404, "The resource '%s' was not found." % resource, "text/plain")
        except (KeyError, ValueError) as e:
            return self.reply(400, "<ApiException><ErrorNumber>10</ErrorNumber><Type>ValidationException</Type>"
                                   "<Message>%s</Message></ApiException>" % escape("Invalid request: %s" % e))
        self.reply(200, "<Response>%s%s%s</Response>" % (el("Status", "OK"), el("DateTimeUTC", time.strftime("%Y-%m-%dT%H:%M:%S", time.gmtime())), body))


def main():
    Handler.ledger_path = sys.argv[1]
    server = ThreadingHTTPServer(("127.0.0.1", int(sys.argv[2]) if len(sys.argv) > 2 else 0), Handler)
    print("listening on http://127.0.0.1:%d/" % server.server_port, flush=True)
    server.serve_forever()


if __name__ == "__main__":
    main()
