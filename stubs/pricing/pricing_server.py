#!/usr/bin/env python3
"""Stand-in for the dynamic pricing service that HMDynamicPriceBroker calls (not the real service).

Answers a POSTed OrderLineItemList by pricing each line item from the price list beside it
(product base price plus the prices of its option codes). Start options let the broker's other
branches be met as the real gateway meets them:
  --max-items N  answer HTTP 504 to a request with more than N line items
  --busy N       answer {"SystemBusy":"1"} to the first N requests
A request whose EffectiveDate lies outside the price list's dates gets {"ReturnCode":"94"}.
"""
import argparse
import datetime
import json
import os
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

PRICE_FIELDS = ("ListPrice", "NetPrice")


def parse_date(text):
    for fmt in ("%Y-%m-%d", "%m/%d/%Y", "%Y-%m-%dT%H:%M:%S"):
        try:
            return datetime.datetime.strptime(str(text), fmt).date()
        except ValueError:
            pass
    return None


def price_item(prices, item):
    result = {"LineItemNumber": item.get("LineItemNumber"),
              "LineItemIdentifier": item.get("LineItemIdentifier", item.get("LineItemNumber"))}
    product = prices["Products"].get(str(item.get("ProductNumber")))
    codes = [str(o.get("Code")) for o in item.get("OptionList") or []]
    missing = [c for c in codes if product is not None and c not in product.get("Options", {})]
    if product is None or missing:
        what = "PRODUCT" if product is None else "OPTION " + ",".join(missing)
        result.update(ReturnCode="2", ReturnMessage=what + " NOT FOUND")
        return result
    result.update(ReturnCode="0", ReturnMessage="SUCCESS")
    for field in PRICE_FIELDS:
        total = product[field] + sum(product["Options"][c][field] for c in codes)
        result[field] = "%.2f" % total
    return result


def answer(prices, request, state, max_items, busy):
    items = request.get("OrderLineItemList") or []
    state["requests"] += 1
    if max_items is not None and len(items) > max_items:
        return 504, {"Message": "Gateway Timeout"}
    if state["requests"] <= busy:
        return 200, {"SystemBusy": "1"}
    if "EffectiveDate" in request:
        when = parse_date(request["EffectiveDate"])
        if when is None or not (parse_date(prices["EffectiveFrom"]) <= when <= parse_date(prices["EffectiveTo"])):
            return 200, {"ReturnCode": "94"}
    return 200, {"ReturnCode": "0", "OrderLineItemResults": [price_item(prices, i) for i in items]}


def main():
    parser = argparse.ArgumentParser(description=__doc__.splitlines()[0])
    parser.add_argument("--port", type=int, required=True)
    parser.add_argument("--prices", default=os.path.join(os.path.dirname(os.path.abspath(__file__)), "prices.json"))
    parser.add_argument("--max-items", type=int, default=None)
    parser.add_argument("--busy", type=int, default=0)
    args = parser.parse_args()
    with open(args.prices) as f:
        prices = json.load(f)
    state = {"requests": 0}

    class Handler(BaseHTTPRequestHandler):
        def log_message(self, *args):
            pass

        def do_POST(self):
            body = self.rfile.read(int(self.headers.get("Content-Length") or 0))
            try:
                status, reply = answer(prices, json.loads(body), state, args.max_items, args.busy)
            except (ValueError, AttributeError, TypeError) as exc:
                status, reply = 400, {"Message": "Bad request: %s" % exc}
            data = json.dumps(reply).encode()
            self.send_response(status)
            self.send_header("Content-Type", "application/json")
            self.send_header("Content-Length", str(len(data)))
            self.end_headers()
            self.wfile.write(data)

    ThreadingHTTPServer(("127.0.0.1", args.port), Handler).serve_forever()


if __name__ == "__main__":
    main()
