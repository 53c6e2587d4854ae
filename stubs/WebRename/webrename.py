#!/usr/bin/env python3
"""Stand-in for the rename web service behind MP3GToolz4.Utilities' WebRename.
GET <any path>?name=<file name without extension> looks the name up (case-insensitively) in a
catalogue file, one track a line: file name, artist, title, disc, track, separated by tabs. It
answers a DataSet as XML with its schema, as a DataSet web service does:
<NewDataSet><xs:schema .../><Table><Artist/><Title/><DiscNo/><TrackNo/></Table></NewDataSet>, an empty field
left out (a null, read back as DBNull), or no Table for a name it doesn't know. The catalogue is read on every request.
Usage: python3 webrename.py <catalogue file> [port, default 8765]"""
import sys
from http.server import BaseHTTPRequestHandler, HTTPServer
from urllib.parse import urlparse, parse_qs
from xml.sax.saxutils import escape

FIELDS = ("Artist", "Title", "DiscNo", "TrackNo")
SCHEMA = ('<xs:schema id="NewDataSet" xmlns:xs="http://www.w3.org/2001/XMLSchema" xmlns:msdata="urn:schemas-microsoft-com:xml-msdata">'
          '<xs:element name="NewDataSet" msdata:IsDataSet="true"><xs:complexType><xs:choice minOccurs="0" maxOccurs="unbounded">'
          '<xs:element name="Table"><xs:complexType><xs:sequence>' +
          "".join('<xs:element name="%s" type="xs:string" minOccurs="0"/>' % k for k in FIELDS) +
          '</xs:sequence></xs:complexType></xs:element></xs:choice></xs:complexType></xs:element></xs:schema>')


class Lookup(BaseHTTPRequestHandler):
    def do_GET(self):
        name = parse_qs(urlparse(self.path).query).get("name", [""])[0].lower()
        table = ""
        with open(sys.argv[1], encoding="utf-8") as catalogue:
            for line in catalogue:
                fields = line.rstrip("\r\n").split("\t")
                if len(fields) == 5 and fields[0].lower() == name:
                    table = "<Table>" + "".join("<%s>%s</%s>" % (k, escape(v), k) for k, v in
                                                zip(FIELDS, fields[1:]) if v) + "</Table>"
                    break
        body = ("<NewDataSet>%s%s</NewDataSet>" % (SCHEMA, table)).encode("utf-8")
        self.send_response(200)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def log_message(self, *args):
        pass


HTTPServer(("localhost", int(sys.argv[2]) if len(sys.argv) > 2 else 8765), Lookup).serve_forever()
