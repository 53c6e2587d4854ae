#!/usr/bin/env python3
"""Stand-in for the rename web service behind 006's WebRename.
GET <any path>?name=<file name without extension> looks the name up (case-insensitively) in a
catalogue file, one track a line: file name, artist, title, disc, track, separated by tabs. It
answers a DataSet as XML: <NewDataSet><Table><Artist/><Title/><DiscNo/><TrackNo/></Table></NewDataSet>,
or an empty <NewDataSet /> for a name it doesn't know. The catalogue is read on every request.
Usage: python3 webrename.py <catalogue file> [port, default 8765]"""
import sys
from http.server import BaseHTTPRequestHandler, HTTPServer
from urllib.parse import urlparse, parse_qs
from xml.sax.saxutils import escape


class Lookup(BaseHTTPRequestHandler):
    def do_GET(self):
        name = parse_qs(urlparse(self.path).query).get("name", [""])[0].lower()
        table = ""
        with open(sys.argv[1], encoding="utf-8") as catalogue:
            for line in catalogue:
                fields = line.rstrip("\r\n").split("\t")
                if len(fields) == 5 and fields[0].lower() == name:
                    table = "<Table>" + "".join("<%s>%s</%s>" % (k, escape(v), k) for k, v in
                                                zip(("Artist", "Title", "DiscNo", "TrackNo"), fields[1:])) + "</Table>"
                    break
        body = ("<NewDataSet>%s</NewDataSet>" % table).encode("utf-8")
        self.send_response(200)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def log_message(self, *args):
        pass


HTTPServer(("localhost", int(sys.argv[2]) if len(sys.argv) > 2 else 8765), Lookup).serve_forever()
