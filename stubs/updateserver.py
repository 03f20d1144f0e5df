#!/usr/bin/env python3
"""Stand-in for the host's update server: serves the files of one folder (Version.txt,
SmartUpdater.exe, the main file) by their file name, whatever host and path the request names, so
the host reaches it as its HTTP proxy (http_proxy=http://127.0.0.1:PORT). Usage: updateserver.py FOLDER PORT"""
import http.server, os, sys

folder, port = sys.argv[1], int(sys.argv[2])

class Handler(http.server.BaseHTTPRequestHandler):
    def do_GET(self):
        path = os.path.join(folder, os.path.basename(self.path.split("?")[0]))
        if not os.path.isfile(path):
            self.send_error(404)
            return
        with open(path, "rb") as f:
            data = f.read()
        self.send_response(200)
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

http.server.HTTPServer(("127.0.0.1", port), Handler).serve_forever()
