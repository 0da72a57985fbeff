#!/usr/bin/env python3
"""Stand-in for the licence server (check_license.php, activate_license.php), not the real one.

It reads the posted form fields hwid and license_key and always refuses: the JSON answer's status
is "invalid", with a message saying why. No setting, key or request makes it answer valid or trial.
Point the program at it with TBMLOG_LICENSE_SERVER=http://127.0.0.1:PORT/api
Usage: python3 stubs/license_server.py [--port 8765]
"""
import argparse
import json
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs


class Handler(BaseHTTPRequestHandler):
    def do_POST(self):
        if not self.path.endswith(("/check_license.php", "/activate_license.php")):
            self.send_error(404)
            return
        length = int(self.headers.get("Content-Length") or 0)
        fields = parse_qs(self.rfile.read(length).decode("utf-8"))
        key = fields.get("license_key", [""])[0].strip()
        message = "No license key given" if not key else f"License key unknown: {key}"
        body = json.dumps({"status": "invalid", "message": message, "days_remaining": 0,
                           "expires_at": "", "key_type": "", "email": "", "max_accounts": 0}).encode()
        self.send_response(200)
        self.send_header("Content-Type", "application/json")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)


def main():
    parser = argparse.ArgumentParser()
    parser.add_argument("--port", type=int, default=8765)
    port = parser.parse_args().port
    ThreadingHTTPServer(("127.0.0.1", port), Handler).serve_forever()


if __name__ == "__main__":
    main()
