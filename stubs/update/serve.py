#!/usr/bin/env python3
# Stand-in for the bank's update site as BClient reaches it: serves the current folder on 127.0.0.1 like
# `python3 -m http.server`, and also as the HTTP proxy that BClient's proxy options (/X= /R=) point BClientUpdt
# at: a proxy request names the site's own address (absolute URI in the request line), and its file is
# served from this folder. Usage: cd stubs/update && python3 serve.py PORT
import http.server, sys, urllib.parse


class Handler(http.server.SimpleHTTPRequestHandler):
    def translate_path(self, path):
        if "://" in path:
            path = "/" + urllib.parse.urlsplit(path).path.rsplit("/", 1)[-1]
        return super().translate_path(path)


http.server.ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Handler).serve_forever()
