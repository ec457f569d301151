#!/usr/bin/env python3
"""Stand-in for the vendor's connection-test server on port 3501, which 測試對外連線 (cmdInternetTest)
asks for the caller's outside address. Each request ends in ETX (0x03); each reply repeats the
request's first ten characters (AP ID and command), then status "00", a six-digit count of 1 and
the caller's address as this server sees it, and ends in ETX."""
import socketserver


class Handler(socketserver.BaseRequestHandler):
    def handle(self):
        pending = b""
        while True:
            chunk = self.request.recv(1024)
            if not chunk:
                return
            pending += chunk
            while b"\x03" in pending:
                request, pending = pending.split(b"\x03", 1)
                address = self.client_address[0].encode()
                self.request.sendall(request[:10].ljust(10) + b"00" + b"000001" + address + b"\x03")


socketserver.ThreadingTCPServer.allow_reuse_address = True
socketserver.ThreadingTCPServer(("127.0.0.1", 3501), Handler).serve_forever()
