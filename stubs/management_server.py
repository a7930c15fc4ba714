#!/usr/bin/env python3
"""Stand-in for the vendor's management server, which admits tuners to a broadcast.

It answers each ping POST (form fields: cp ping version, ci client code, si server code,
cs client status 0 failed / 1 refused / 2 request / 3 connected, ...) with
"protocol;accepted;period;redirect". A tuner is admitted while fewer than --max tuners hold a
place; --refuse admits none. Each ping is logged on standard output.

    python3 management_server.py PORT [--max N] [--refuse] [--period SECONDS]
"""
import argparse
import sys
import urllib.parse
from http.server import BaseHTTPRequestHandler, HTTPServer

PROTOCOL = "1.0"
REQUEST, CONNECTED = "2", "3"


def main():
    parser = argparse.ArgumentParser()
    parser.add_argument("port", type=int)
    parser.add_argument("--max", type=int, default=1000)
    parser.add_argument("--refuse", action="store_true")
    parser.add_argument("--period", type=int, default=60)
    args = parser.parse_args()
    admitted = set()

    class Handler(BaseHTTPRequestHandler):
        def do_POST(self):
            body = self.rfile.read(int(self.headers.get("Content-Length", 0))).decode("ascii", "replace")
            fields = {k: v[0] for k, v in urllib.parse.parse_qs(body, keep_blank_values=True).items()}
            client, status = fields.get("ci", ""), fields.get("cs", "")
            if status in (REQUEST, CONNECTED) and not args.refuse and (client in admitted or len(admitted) < args.max):
                admitted.add(client)
                accepted = 1
            else:
                admitted.discard(client)
                accepted = 0
            print("ping", " ".join(f"{k}={v}" for k, v in sorted(fields.items())), "accepted=%d" % accepted, flush=True)
            answer = f"{PROTOCOL};{accepted};{args.period};".encode("ascii")
            self.send_response(200)
            self.send_header("Content-Type", "text/plain")
            self.send_header("Content-Length", str(len(answer)))
            self.end_headers()
            self.wfile.write(answer)

        def log_message(self, *a):
            pass

    HTTPServer(("127.0.0.1", args.port), Handler).serve_forever()


if __name__ == "__main__":
    sys.exit(main())
