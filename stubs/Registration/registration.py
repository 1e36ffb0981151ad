#!/usr/bin/env python3
"""Stand-in for the product registration web service that 009 BCLicense's ProductRegistration
proxy calls (plain standard-library Python 3): a SOAP 1.1 endpoint on 127.0.0.1 for the operations
RegisterSoftware and RegisterSoftwareProduction (namespace http://calvotro.com/).
It always refuses: every call is answered with a SOAP fault that names the operation and the
serial number sent, which the proxy throws as a SoapException (the empty detail says the fault concerns the body).
"""
import sys
import xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from xml.sax.saxutils import escape

SOAP = "http://schemas.xmlsoap.org/soap/envelope/"
NS = "http://calvotro.com/"
OPERATIONS = ("RegisterSoftware", "RegisterSoftwareProduction")


def fault(code, text):
    return ('<?xml version="1.0" encoding="utf-8"?><soap:Envelope xmlns:soap="%s"><soap:Body><soap:Fault>'
            '<faultcode>soap:%s</faultcode><faultstring>%s</faultstring><detail/></soap:Fault></soap:Body></soap:Envelope>'
            % (SOAP, code, escape(text))).encode("utf-8")


class Handler(BaseHTTPRequestHandler):
    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        try:
            call = ET.fromstring(body).find("{%s}Body" % SOAP)[0]
            op = call.tag.replace("{%s}" % NS, "")
            if op not in OPERATIONS:
                reply = fault("Client", "Unknown operation " + op + ".")
            else:
                serial = call.findtext("{%s}user/{%s}SerialNumber" % (NS, NS)) or ""
                reply = fault("Client", "%s refused: this registration service registers no product "
                                        "(serial number '%s')." % (op, serial))
        except (ET.ParseError, IndexError, TypeError) as e:
            reply = fault("Client", "The request is not a SOAP message: %s" % e)
        self.send_response(500)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(reply)))
        self.end_headers()
        self.wfile.write(reply)

    def log_message(self, fmt, *args):
        sys.stderr.write("%s %s\n" % (self.command, fmt % args))


if __name__ == "__main__":
    ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Handler).serve_forever()
