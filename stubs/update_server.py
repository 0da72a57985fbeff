#!/usr/bin/env python3
"""Replacement for the update server, not the real one.

It publishes one file under a version given to it: Update/version.json with Version, DownloadUrl
(back to this server), ReleaseNotes, IsCritical, FileSize and Checksum (the file's SHA-256, computed
here), and the file itself under Update/ with Content-Length.
Point the program at it with TBMLOG_UPDATE_SERVER=http://127.0.0.1:PORT
Usage: python3 stubs/update_server.py --file SETUP.exe --version 1.0.1 [--port 8766]
       [--notes TEXT] [--critical]
"""
import argparse
import hashlib
import json
import os
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer


def main():
    parser = argparse.ArgumentParser()
    parser.add_argument("--file", required=True)
    parser.add_argument("--version", required=True)
    parser.add_argument("--port", type=int, default=8766)
    parser.add_argument("--notes", default="")
    parser.add_argument("--critical", action="store_true")
    args = parser.parse_args()

    data = open(args.file, "rb").read()
    name = os.path.basename(args.file)
    info = json.dumps({
        "Version": args.version,
        "DownloadUrl": f"http://127.0.0.1:{args.port}/Update/{name}",
        "ReleaseNotes": args.notes,
        "IsCritical": args.critical,
        "FileSize": len(data),
        "Checksum": hashlib.sha256(data).hexdigest(),
    }).encode()
    files = {"/Update/version.json": (info, "application/json"),
             f"/Update/{name}": (data, "application/octet-stream")}

    class Handler(BaseHTTPRequestHandler):
        def do_GET(self):
            if self.path not in files:
                self.send_error(404)
                return
            body, kind = files[self.path]
            self.send_response(200)
            self.send_header("Content-Type", kind)
            self.send_header("Content-Length", str(len(body)))
            self.end_headers()
            self.wfile.write(body)

    ThreadingHTTPServer(("127.0.0.1", args.port), Handler).serve_forever()


if __name__ == "__main__":
    main()
