#!/usr/bin/env python3
"""Stand-in for the e-invoice platform's SOAP web service (contract InvoiceAPI, namespace
http://webservice.syvovex.com/) that InvPost.exe calls through SyvovexService.InvoiceAPIClient.

It answers the six operations InvPost calls, with the reply codes InvPost's CheckReturnCode reads:
  QueryOfficeInfo      the office's settings as tagged text (<QRCode>...</QRCode>), or "invalid"
  ApplyInvoiceNumber   an apply id for an office, year (ROC) and term; "error" for a bad year/term
  TakeInvoiceNumber    "PFX;first;last", the apply's range of the year and term; "nodata" if unknown
  UploadInvoice        S0 kept; S2 a number it already holds; S1 a document it can't read
  UploadCancelInvoice  C0 cancelled; C4 a number it doesn't hold; C5 already cancelled; C1 unreadable
  UploadVoidInvoice    V0 cancellation undone; V4 a number it doesn't hold; V2 not cancelled;
                       V5 already undone; V1 unreadable
Every operation answers "invalid" unless officeid is an office of the settings and posid its posid.

Usage: invoice_service.py PORT STATE_DIR
Binds 127.0.0.1:PORT. The offices are read from STATE_DIR/settings.ini, else settings.ini beside
this file (one section per business number: posid, qrcode, name, prefix, range). What it is sent
and hands out is kept in STATE_DIR/state.xml.
"""
import configparser
import os
import re
import sys
import threading
import xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from xml.sax.saxutils import escape

SOAP = "http://schemas.xmlsoap.org/soap/envelope/"
NS = "http://webservice.syvovex.com/"
LOCK = threading.Lock()
OPS = ("QueryOfficeInfo", "ApplyInvoiceNumber", "TakeInvoiceNumber", "UploadInvoice", "UploadCancelInvoice",
       "UploadVoidInvoice")


class Store:
    def __init__(self, folder):
        self.file = os.path.join(folder, "state.xml")
        own = os.path.join(folder, "settings.ini")
        self.settings = configparser.ConfigParser()
        self.settings.read(own if os.path.exists(own) else
                           os.path.join(os.path.dirname(os.path.abspath(__file__)), "settings.ini"),
                           encoding="utf-8")
        os.makedirs(folder, exist_ok=True)
        self.root = ET.parse(self.file).getroot() if os.path.exists(self.file) else ET.Element("state")

    def save(self):
        ET.ElementTree(self.root).write(self.file + ".new", encoding="utf-8", xml_declaration=True)
        os.replace(self.file + ".new", self.file)

    def find(self, tag, **attrs):
        for e in self.root.iter(tag):
            if all(e.get(k) == v for k, v in attrs.items()):
                return e
        return None

    # --- operations: each takes the request's fields by name and returns the reply text ---

    def QueryOfficeInfo(self, officeid, **_):
        o = self.settings[officeid]
        return "<OfficeInfo><OfficeId>%s</OfficeId><Name>%s</Name><QRCode>%s</QRCode></OfficeInfo>" % (
            officeid, o.get("name", ""), o.get("qrcode", ""))

    def ApplyInvoiceNumber(self, year, month, officeid, posno, **_):
        if not re.fullmatch(r"\d{2,3}", year or "") or not re.fullmatch(r"0?(1|3|5|7|9|11)", month or ""):
            return "error"
        term = "%02d" % int(month)
        applyid = "%s%03d%s%04d" % (officeid, int(year), term, len(list(self.root.iter("apply"))) + 1)
        ET.SubElement(self.root, "apply", id=applyid, office=officeid, year=str(int(year)), term=term,
                      posno=posno or "")
        return applyid

    def TakeInvoiceNumber(self, applyid, officeid, **_):
        a = self.find("apply", id=applyid or "", office=officeid)
        if a is None:
            return "nodata"
        if a.get("range") is None:
            track = self.find("track", office=officeid, year=a.get("year"), term=a.get("term"))
            if track is None:
                track = ET.SubElement(self.root, "track", office=officeid, year=a.get("year"),
                                      term=a.get("term"), next="0")
            first = int(track.get("next"))
            last = first + self.settings[officeid].getint("range", 50) - 1
            if last > 99999999:
                return "nodata"
            track.set("next", str(last + 1))
            a.set("range", "%s;%08d;%08d" % (self.settings[officeid].get("prefix", "AA"), first, last))
        return a.get("range")

    def UploadInvoice(self, invoicexml, officeid, posno, **_):
        doc, number = read_doc(invoicexml)
        if doc is None:
            return "S1"
        if self.find("invoice", office=officeid, number=number) is not None:
            return "S2"
        inv = ET.SubElement(self.root, "invoice", office=officeid, number=number, status="issued")
        ET.SubElement(inv, "upload", posno=posno or "").append(doc)
        return "S0"

    def UploadCancelInvoice(self, invoicexml, officeid, posno, **_):
        doc, number = read_doc(invoicexml)
        if doc is None:
            return "C1"
        inv = self.find("invoice", office=officeid, number=number)
        if inv is None:
            return "C4"
        if inv.get("status") == "cancelled":
            return "C5"
        inv.set("status", "cancelled")
        ET.SubElement(inv, "cancel", posno=posno or "").append(doc)
        return "C0"

    def UploadVoidInvoice(self, invoicexml, officeid, posno, **_):
        doc, number = read_doc(invoicexml)
        if doc is None:
            return "V1"
        inv = self.find("invoice", office=officeid, number=number)
        if inv is None:
            return "V4"
        if inv.get("status") != "cancelled":
            return "V5" if len(inv) and inv[-1].tag == "void" else "V2"
        inv.set("status", "issued")
        ET.SubElement(inv, "void", posno=posno or "").append(doc)
        return "V0"


def read_doc(text):
    """The <Invoice> document sent as text, and its InvoiceNumber; (None, None) if unreadable."""
    try:
        doc = ET.fromstring((text or "").encode("utf-8"))
    except ET.ParseError:
        return None, None
    number = (doc.findtext("InvoiceNumber") or "").strip()
    if doc.tag != "Invoice" or not re.fullmatch(r"[A-Z]{2}\d{8}", number):
        return None, None
    return doc, number


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        try:
            op = ET.fromstring(body).find("{%s}Body" % SOAP)[0]
            name = op.tag.split("}")[-1]
            args = {c.tag.split("}")[-1]: c.text or "" for c in op}
            if op.tag != "{%s}%s" % (NS, name) or name not in OPS:
                raise ValueError("no operation " + name)
        except (ET.ParseError, IndexError, TypeError, ValueError) as e:
            return self.reply(500, "<S:Fault><faultcode>S:Client</faultcode><faultstring>%s</faultstring>"
                                   "</S:Fault>" % escape(str(e)))
        with LOCK:
            store = self.server.store
            office = args.get("officeid", "")
            if office in store.settings and args.get("posid") == store.settings[office].get("posid"):
                result = getattr(store, name)(**args)
                store.save()
            else:
                result = "invalid"
        sys.stderr.write("%s %s -> %s\n" % (name, office, result.split("<QRCode>")[0]))
        self.reply(200, '<ns2:%sResponse xmlns:ns2="%s"><return>%s</return></ns2:%sResponse>' % (
            name, NS, escape(result), name))

    def reply(self, code, body):
        data = ('<?xml version="1.0" encoding="UTF-8"?><S:Envelope xmlns:S="%s"><S:Body>%s</S:Body>'
                '</S:Envelope>' % (SOAP, body)).encode("utf-8")
        self.send_response(code)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def log_message(self, *_):
        pass


if __name__ == "__main__":
    server = ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Handler)
    server.store = Store(sys.argv[2])
    print("listening on 127.0.0.1:%s" % sys.argv[1], flush=True)
    server.serve_forever()
