#!/usr/bin/env python3
"""Stand-in for the symbol service that pmsymreq calls (not the real service).

GET  /scripts/PMSymGetDate.php?a=CODE  answers the latest symbols date of that manufacturer code
     from symbol_dates.txt beside this file, "NA" for a code it doesn't know.
POST /scripts/PMSymReq.php             records the posted fields a..l as a JSON line in the record
     file and answers a line made from them.
Listens on 127.0.0.1: http on --http-port, https on --https-port with --cert and --key.
"""
import argparse
import json
import os
import ssl
import threading
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlsplit

HERE = os.path.dirname(os.path.abspath(__file__))


def latest_dates(path):
    dates = {}
    with open(path) as f:
        for line in f:
            line = line.strip()
            if line and not line.startswith("#"):
                code, date = line.split("=", 1)
                dates[code.strip().upper()] = date.strip()
    return dates


def make_handler(dates_path, record_path):
    class Handler(BaseHTTPRequestHandler):
        def log_message(self, *args):
            pass

        def answer(self, status, text):
            data = text.encode("utf-8")
            self.send_response(status)
            self.send_header("Content-Type", "text/html; charset=utf-8")
            self.send_header("Content-Length", str(len(data)))
            self.end_headers()
            self.wfile.write(data)

        def do_GET(self):
            url = urlsplit(self.path)
            if url.path != "/scripts/PMSymGetDate.php":
                return self.answer(404, "Not Found")
            code = parse_qs(url.query).get("a", [""])[0].strip().upper()
            self.answer(200, latest_dates(dates_path).get(code, "NA"))

        def do_POST(self):
            if urlsplit(self.path).path != "/scripts/PMSymReq.php":
                return self.answer(404, "Not Found")
            body = self.rfile.read(int(self.headers.get("Content-Length") or 0)).decode("utf-8")
            fields = {k: v[0] for k, v in parse_qs(body, keep_blank_values=True).items()}
            with open(record_path, "a") as f:
                f.write(json.dumps(fields) + "\n")
            get = lambda k: fields.get(k, "")
            self.answer(200, "Thank you, %s %s (%s). Your report on part %s of catalog %s (%s, symbols of %s) "
                             "was received: %s." % (get("a"), get("b"), get("c"), get("g"), get("f"), get("e"),
                                                   get("h"), get("k") or "no issue given"))

    return Handler


def main():
    parser = argparse.ArgumentParser(description=__doc__.splitlines()[0])
    parser.add_argument("--http-port", type=int, default=80)
    parser.add_argument("--https-port", type=int, default=443)
    parser.add_argument("--cert", required=True)
    parser.add_argument("--key", required=True)
    parser.add_argument("--dates", default=os.path.join(HERE, "symbol_dates.txt"))
    parser.add_argument("--record", default="/tmp/symbolservice-requests.txt")
    args = parser.parse_args()
    handler = make_handler(args.dates, args.record)
    http = ThreadingHTTPServer(("127.0.0.1", args.http_port), handler)
    https = ThreadingHTTPServer(("127.0.0.1", args.https_port), handler)
    context = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
    context.load_cert_chain(args.cert, args.key)
    https.socket = context.wrap_socket(https.socket, server_side=True)
    threading.Thread(target=http.serve_forever, daemon=True).start()
    https.serve_forever()


if __name__ == "__main__":
    main()
