#!/usr/bin/python3
"""Stand-in for SQL Server, for SqlFtpAccountStore (DBMode 1) where no SQL Server can be had.

A TDS server on a loopback port that hands each statement to SQLite, on a database file created
from the schema file (MainService/FTPShadowDatabase.sql). It speaks only what this
project's SqlClient calls need: PRELOGIN (encryption not supported, so the login comes in clear),
LOGIN7 (accepted), SQL batches, RPC sp_executesql with string parameters, result sets with their
column types (nvarchar, int, bit, taken from the schema) and rows, row counts, and an error reply
when SQLite refuses a statement. T-SQL that SQLite lacks: only "UPDATE t SET ... FROM t WHERE ...".

    /usr/bin/python3 stubs/tds_sqlite.py PORT DATABASE_FILE SCHEMA_FILE
"""
import os
import re
import socket
import sqlite3
import struct
import sys
import threading

COLLATION = bytes([0x09, 0x04, 0xD0, 0x00, 0x34])  # Latin1_General_CI_AS
TYPES = {}  # column name -> "nvarchar" / "int" / "bit", read from the schema


def load_schema(schema_file):
    text = open(schema_file, encoding="utf-8").read()
    for name, kind in re.findall(r"\[(\w+)\]\s+(nvarchar|int|bit)\b", text, re.I):
        TYPES[name.lower()] = kind.lower()
    return text


def translate(sql):
    # SQLite has no "UPDATE [T] SET ... FROM [T] WHERE ...": the FROM of the same table goes.
    return re.sub(r"(?is)^(\s*UPDATE\s+(\[?\w+\]?)\s+SET\s+.*?)\s+FROM\s+\2\s+(WHERE\s+.*)$", r"\1 \3", sql)


def b_varchar(text):
    data = text.encode("utf-16-le")
    return bytes([len(text)]) + data


def us_varchar(text):
    return struct.pack("<H", len(text)) + text.encode("utf-16-le")


class Session:
    def __init__(self, sock, database):
        self.sock = sock
        self.db = sqlite3.connect(database, isolation_level=None, check_same_thread=False)
        self.version = 0x74000004

    # ---- packets
    def read_message(self):
        kind, payload = None, b""
        while True:
            header = self.recv_exact(8)
            if header is None:
                return None, None
            kind, status, length = header[0], header[1], struct.unpack(">H", header[2:4])[0]
            payload += self.recv_exact(length - 8)
            if status & 0x01:
                return kind, payload

    def recv_exact(self, count):
        data = b""
        while len(data) < count:
            chunk = self.sock.recv(count - len(data))
            if not chunk:
                return None
            data += chunk
        return data

    def send_message(self, payload, kind=0x04):
        size = 4096 - 8
        chunks = [payload[i:i + size] for i in range(0, len(payload), size)] or [b""]
        for number, chunk in enumerate(chunks):
            status = 0x01 if number == len(chunks) - 1 else 0x00
            self.sock.sendall(struct.pack(">BBHHBB", kind, status, len(chunk) + 8, 0, (number + 1) % 256, 0) + chunk)

    # ---- tokens
    def done(self, status, count=0, command=0xC1):
        # A count counts as rows affected only where the command is not a SELECT (0xC1).
        count_field = struct.pack("<Q", count) if self.version >= 0x72000000 else struct.pack("<I", count)
        return struct.pack("<BHH", 0xFD, status, command) + count_field

    def error(self, message):
        body = struct.pack("<IBB", 50000, 1, 16) + us_varchar(message) + b_varchar("tds_sqlite") + b_varchar("")
        body += struct.pack("<I", 1) if self.version >= 0x72000000 else struct.pack("<H", 1)
        return struct.pack("<BH", 0xAA, len(body)) + body

    def envchange(self, kind, new, old):
        body = bytes([kind]) + new + old
        return struct.pack("<BH", 0xE3, len(body)) + body

    # ---- requests
    def prelogin(self):
        options = [(0x00, bytes([9, 0, 0, 0, 0, 0])), (0x01, bytes([0x02])), (0x02, b"\x00"), (0x03, b"\x00\x00\x00\x00"), (0x04, b"\x00")]
        offset = len(options) * 5 + 1
        head, body = b"", b""
        for token, data in options:
            head += struct.pack(">BHH", token, offset + len(body), len(data))
            body += data
        self.send_message(head + b"\xFF" + body)

    def login(self, payload):
        self.version = struct.unpack("<I", payload[4:8])[0]
        version = struct.pack(">I", self.version)
        ack = bytes([1]) + version + b_varchar("Microsoft SQL Server") + bytes([9, 0, 0, 0])
        tokens = struct.pack("<BH", 0xAD, len(ack)) + ack
        tokens += self.envchange(1, b_varchar("FTPShadowDatabase"), b_varchar("master"))
        tokens += self.envchange(7, bytes([5]) + COLLATION, b"\x00")
        tokens += self.envchange(4, b_varchar("4096"), b_varchar("4096"))
        self.send_message(tokens + self.done(0))

    def skip_headers(self, payload):
        if self.version >= 0x72000000:
            return payload[struct.unpack("<I", payload[:4])[0]:]
        return payload

    def read_value(self, data, pos):
        kind = data[pos]
        pos += 1
        if kind in (0xE7, 0xEF, 0xA7, 0xAF):  # n/var/char
            max_length = struct.unpack("<H", data[pos:pos + 2])[0]
            pos += 7  # max length, collation
            encoding = "utf-16-le" if kind in (0xE7, 0xEF) else "latin-1"
            if max_length == 0xFFFF:  # PLP
                total = struct.unpack("<Q", data[pos:pos + 8])[0]
                pos += 8
                if total == 0xFFFFFFFFFFFFFFFF:
                    return None, pos
                raw = b""
                while True:
                    chunk = struct.unpack("<I", data[pos:pos + 4])[0]
                    pos += 4
                    if chunk == 0:
                        return raw.decode(encoding), pos
                    raw += data[pos:pos + chunk]
                    pos += chunk
            length = struct.unpack("<H", data[pos:pos + 2])[0]
            pos += 2
            if length == 0xFFFF:
                return None, pos
            return data[pos:pos + length].decode(encoding), pos + length
        if kind == 0x26:  # intn
            pos += 1
            length = data[pos]
            pos += 1
            return (int.from_bytes(data[pos:pos + length], "little", signed=True) if length else None), pos + length
        raise ValueError("parameter type 0x%02X is not served" % kind)

    def rpc(self, payload):
        data = self.skip_headers(payload)
        pos = 0
        name_length = struct.unpack("<H", data[pos:pos + 2])[0]
        pos += 2
        if name_length == 0xFFFF:
            proc = struct.unpack("<H", data[pos:pos + 2])[0]
            pos += 2
        else:
            proc = data[pos:pos + name_length * 2].decode("utf-16-le")
            pos += name_length * 2
        pos += 2  # option flags
        if proc not in (10, "sp_executesql"):
            return self.reply_error("only sp_executesql is served")
        values = []
        while pos < len(data):
            length = data[pos]
            name = data[pos + 1:pos + 1 + length * 2].decode("utf-16-le")
            pos += 1 + length * 2 + 1  # name, status flags
            value, pos = self.read_value(data, pos)
            values.append((name, value))
        statement = values[0][1]
        parameters = {name.lstrip("@"): value for name, value in values[2:]}
        self.execute(statement, parameters)

    def batch(self, payload):
        self.execute(self.skip_headers(payload).decode("utf-16-le"), {})

    def reply_error(self, message):
        self.send_message(self.error(message) + self.done(0x0002))

    def execute(self, statement, parameters):
        try:
            cursor = self.db.execute(translate(statement), parameters)
            rows = cursor.fetchall() if cursor.description else None
        except (sqlite3.Error, ValueError) as exception:
            return self.reply_error(str(exception))
        if rows is None:
            return self.send_message(self.done(0x0010, max(cursor.rowcount, 0), 0))
        names = [column[0] for column in cursor.description]
        kinds = [TYPES.get(name.lower(), "nvarchar") for name in names]
        tokens = struct.pack("<BH", 0x81, len(names))
        for name, kind in zip(names, kinds):
            tokens += struct.pack("<I" if self.version >= 0x72000000 else "<H", 0) + struct.pack("<H", 0x0009)
            if kind == "int":
                tokens += bytes([0x26, 4])
            elif kind == "bit":
                tokens += bytes([0x68, 1])
            else:
                tokens += bytes([0xE7]) + struct.pack("<H", 8000) + COLLATION
            tokens += b_varchar(name)
        for row in rows:
            tokens += b"\xD1"
            for value, kind in zip(row, kinds):
                if value is None:
                    tokens += b"\x00" if kind in ("int", "bit") else b"\xFF\xFF"
                elif kind == "int":
                    tokens += b"\x04" + struct.pack("<i", int(value))
                elif kind == "bit":
                    tokens += b"\x01" + bytes([1 if int(value) else 0])
                else:
                    text = str(value).encode("utf-16-le")
                    tokens += struct.pack("<H", len(text)) + text
        self.send_message(tokens + self.done(0x0010, len(rows)))

    def serve(self):
        handlers = {0x12: lambda payload: self.prelogin(), 0x10: self.login, 0x01: self.batch, 0x03: self.rpc}
        try:
            while True:
                kind, payload = self.read_message()
                if kind is None:
                    return
                if kind in handlers:
                    handlers[kind](payload)
                elif kind != 0x06:  # an attention needs no answer here
                    self.reply_error("request type 0x%02X is not served" % kind)
        except (ConnectionError, OSError):
            pass
        finally:
            self.sock.close()
            self.db.close()


def main():
    port, database, schema_file = int(sys.argv[1]), sys.argv[2], sys.argv[3]
    schema = load_schema(schema_file)
    if not os.path.exists(database):
        with sqlite3.connect(database) as db:
            db.executescript(schema)
    server = socket.socket()
    server.setsockopt(socket.SOL_SOCKET, socket.SO_REUSEADDR, 1)
    server.bind(("127.0.0.1", port))
    server.listen(16)
    print("tds_sqlite listening on 127.0.0.1:%d, database %s" % (port, database), flush=True)
    while True:
        client, _ = server.accept()
        threading.Thread(target=Session(client, database).serve, daemon=True).start()


if __name__ == "__main__":
    main()
