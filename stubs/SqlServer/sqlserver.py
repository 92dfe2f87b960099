#!/usr/bin/env python3
"""Stand-in for SQL Server on this machine, for the program's System.Data.SqlClient connection.

It speaks TDS 7.4 on 127.0.0.1 at the port it is given: PRELOGIN (no encryption), LOGIN7 checked
against the user and password it was started with, SQL batches, RPC sp_executesql with its
parameters, attention, and MARS sessions (SMP), since the program leaves readers open. Each
database is an SQLite file in the data folder, created from src/Database/Schema.sql on first use.
"SELECT TOP n", the one T-SQL form the program sends that SQLite spells differently, is rewritten
as LIMIT n. Results carry column types from the schema, DONE tokens carry row counts, and errors
go back as ERROR tokens, so SqlClient raises SqlException.

    python3 sqlserver.py --port 14330 --user sa --password secret --data /tmp/databases
"""
import argparse
import os
import re
import socketserver
import sqlite3
import struct

PRELOGIN, LOGIN7, SQL_BATCH, RPC, ATTENTION, REPLY = 0x12, 0x10, 0x01, 0x03, 0x06, 0x04
SMP_SYN, SMP_ACK, SMP_FIN, SMP_DATA = 0x01, 0x02, 0x04, 0x08
DONE_FINAL, DONE_ERROR, DONE_COUNT, DONE_ATTN = 0x00, 0x02, 0x10, 0x20
COLLATION = bytes([0x09, 0x04, 0xD0, 0x00, 0x34])  # Latin1_General_CI_AS
INT4, INT8, BIT, FLOAT, NVARCHAR, VARBINARY = "int", "bigint", "bit", "float", "nvarchar", "varbinary"
DECLARED = {"INT": INT4, "INTEGER": INT4, "SMALLINT": INT4, "TINYINT": INT4, "BIGINT": INT8, "BIT": BIT,
            "FLOAT": FLOAT, "REAL": FLOAT, "NVARCHAR": NVARCHAR, "VARCHAR": NVARCHAR, "NCHAR": NVARCHAR,
            "CHAR": NVARCHAR, "NTEXT": NVARCHAR, "TEXT": NVARCHAR, "VARBINARY": VARBINARY, "BINARY": VARBINARY}


class SqlError(Exception):
    def __init__(self, number, message, severity=16):
        super().__init__(message)
        self.number, self.severity = number, severity


def utf16(text):
    return text.encode("utf-16-le")


def b_varchar(text):
    data = utf16(text)
    return bytes([len(data) // 2]) + data


def us_varchar(text):
    data = utf16(text)
    return struct.pack("<H", len(data) // 2) + data


def done(status, rows=0, token=0xFD, command=0xC1):
    return struct.pack("<BHHQ", token, status, command, rows)


def error_token(number, message, severity, server):
    body = struct.pack("<iBB", number, 1, severity) + us_varchar(message) + b_varchar(server) + b_varchar("")
    body += struct.pack("<i", 1)
    return struct.pack("<BH", 0xAA, len(body)) + body


def env_change(kind, new, old):
    body = bytes([kind]) + new + old
    return struct.pack("<BH", 0xE3, len(body)) + body


# ---- reading what the client sends -------------------------------------------------------

def skip_all_headers(data):
    """Requests from TDS 7.2 on start with ALL_HEADERS, led by its total length."""
    return struct.unpack_from("<I", data, 0)[0]


def read_plp(data, pos):
    total = struct.unpack_from("<Q", data, pos)[0]
    pos += 8
    if total == 0xFFFFFFFFFFFFFFFF:
        return None, pos
    chunks = []
    while True:
        size = struct.unpack_from("<I", data, pos)[0]
        pos += 4
        if size == 0:
            return b"".join(chunks), pos
        chunks.append(data[pos:pos + size])
        pos += size


def read_value(data, pos):
    """One TYPE_INFO and its value, as the RPC parameters carry them."""
    kind = data[pos]
    pos += 1
    fixed = {0x30: "<B", 0x34: "<h", 0x38: "<i", 0x7F: "<q", 0x32: "<B", 0x3E: "<d", 0x3B: "<f"}
    if kind in fixed:
        value = struct.unpack_from(fixed[kind], data, pos)[0]
        return value, pos + struct.calcsize(fixed[kind])
    if kind in (0x26, 0x68, 0x6D):  # INTN, BITN, FLTN
        pos += 1
        size = data[pos]
        pos += 1
        if size == 0:
            return None, pos
        raw = data[pos:pos + size]
        pos += size
        if kind == 0x6D:
            return struct.unpack("<d" if size == 8 else "<f", raw)[0], pos
        return int.from_bytes(raw, "little", signed=kind == 0x26), pos
    if kind in (0xE7, 0xEF, 0xA7, 0xAF, 0xA5, 0xAD):  # (N)VARCHAR, (N)CHAR, VARBINARY, BINARY
        maxlen = struct.unpack_from("<H", data, pos)[0]
        pos += 2
        if kind not in (0xA5, 0xAD):
            pos += 5
        if maxlen == 0xFFFF:
            raw, pos = read_plp(data, pos)
        else:
            size = struct.unpack_from("<H", data, pos)[0]
            pos += 2
            raw = None if size == 0xFFFF else data[pos:pos + size]
            pos += 0 if raw is None else size
        if raw is None or kind in (0xA5, 0xAD):
            return raw, pos
        return raw.decode("utf-16-le" if kind in (0xE7, 0xEF) else "cp1252"), pos
    raise SqlError(8016, "The stand-in does not take parameters of TDS type 0x%02X." % kind)


def read_rpc(data):
    """The statement and named parameters of an sp_executesql call."""
    pos = skip_all_headers(data)
    name_length = struct.unpack_from("<H", data, pos)[0]
    pos += 2
    if name_length == 0xFFFF:
        proc_id = struct.unpack_from("<H", data, pos)[0]
        name = {10: "sp_executesql"}.get(proc_id, "#%d" % proc_id)
        pos += 2
    else:
        name = data[pos:pos + 2 * name_length].decode("utf-16-le")
        pos += 2 * name_length
    pos += 2  # option flags
    values = []
    while pos < len(data) and data[pos] not in (0x80, 0xFF, 0xFE):
        size = data[pos]
        param = data[pos + 1:pos + 1 + 2 * size].decode("utf-16-le")
        pos += 1 + 2 * size + 1  # name, status flags
        value, pos = read_value(data, pos)
        values.append((param, value))
    if name.lower() not in ("sp_executesql", "dbo.sp_executesql", "sys.sp_executesql") or not values:
        raise SqlError(2812, "Could not find stored procedure '%s'." % name)
    return values[0][1], {param.lstrip("@"): value for param, value in values[2:]}


def read_login(data):
    """User, password and database of a LOGIN7 record."""
    def field(index):
        offset, length = struct.unpack_from("<HH", data, 36 + 4 * index)
        return data[offset:offset + 2 * length]
    packet_size = struct.unpack_from("<I", data, 8)[0]
    # The password is sent with each byte's nibbles swapped and XORed with 0xA5.
    password = bytes((((b ^ 0xA5) & 0x0F) << 4) | ((b ^ 0xA5) >> 4) for b in field(2))
    return (field(1).decode("utf-16-le"), password.decode("utf-16-le"), field(8).decode("utf-16-le"),
            packet_size)


# ---- results -------------------------------------------------------------------------------

def declared_types(db, sql):
    """Declared column types of the tables the statement names, by column name."""
    types = {}
    for table in re.findall(r"\b(?:FROM|JOIN|INTO|UPDATE)\s+\[?(\w+)", sql, re.I):
        for column in db.execute("PRAGMA table_info(%s)" % table).fetchall():
            types.setdefault(column[1].lower(), DECLARED.get(re.sub(r"\W.*", "", column[2].upper())))
    return types


def conforms(kind, values):
    checks = {INT4: lambda v: isinstance(v, int) and -2 ** 31 <= v < 2 ** 31, INT8: lambda v: isinstance(v, int),
              BIT: lambda v: v in (0, 1), FLOAT: lambda v: isinstance(v, (int, float)),
              NVARCHAR: lambda v: isinstance(v, str), VARBINARY: lambda v: isinstance(v, bytes)}
    return kind is not None and all(v is None or checks[kind](v) for v in values)


def column_type(declared, values):
    if conforms(declared, values):
        return declared
    for kind in (INT4, INT8, FLOAT, VARBINARY, NVARCHAR):
        if conforms(kind, values):
            return kind
    return NVARCHAR


def type_info(kind, values):
    if kind in (INT4, INT8, BIT, FLOAT):
        return {INT4: b"\x26\x04", INT8: b"\x26\x08", BIT: b"\x68\x01", FLOAT: b"\x6D\x08"}[kind]
    longest = max((len(utf16(v)) if kind == NVARCHAR else len(v) for v in values if v is not None), default=0)
    size = 0xFFFF if longest > 8000 else 8000
    return (b"\xE7" + struct.pack("<H", size) + COLLATION) if kind == NVARCHAR else b"\xA5" + struct.pack("<H", size)


def encode_value(kind, value, plp):
    if kind in (INT4, INT8, BIT, FLOAT):
        if value is None:
            return b"\x00"
        formats = {INT4: "<i", INT8: "<q", BIT: "<B", FLOAT: "<d"}
        raw = struct.pack(formats[kind], float(value) if kind == FLOAT else int(value))
        return bytes([len(raw)]) + raw
    if value is None:
        return b"\xFF" * (8 if plp else 2)
    raw = utf16(value) if kind == NVARCHAR else value
    if plp:
        return struct.pack("<QI", len(raw), len(raw)) + raw + b"\x00\x00\x00\x00" if raw else struct.pack("<QI", 0, 0)
    return struct.pack("<H", len(raw)) + raw


def result_set(db, sql, cursor):
    rows = cursor.fetchall()
    declared = declared_types(db, sql)
    names = [column[0] for column in cursor.description]
    kinds = [column_type(declared.get(name.lower()), [row[i] for row in rows]) for i, name in enumerate(names)]
    infos = [type_info(kind, [row[i] for row in rows]) for i, kind in enumerate(kinds)]
    out = struct.pack("<BH", 0x81, len(names))
    for name, info in zip(names, infos):
        out += struct.pack("<IH", 0, 0x0009) + info + b_varchar(name)
    for row in rows:
        out += b"\xD1" + b"".join(encode_value(kind, value, info[1:3] == b"\xFF\xFF")
                                  for kind, value, info in zip(kinds, row, infos))
    return out, len(rows)


def to_sqlite(sql):
    """T-SQL that SQLite spells differently: SELECT TOP n ... becomes SELECT ... LIMIT n."""
    match = re.match(r"(?is)^\s*SELECT\s+TOP\s*\(?\s*(\d+)\s*\)?\s+(.*?)\s*;?\s*$", sql)
    return "SELECT %s LIMIT %s" % (match.group(2), match.group(1)) if match else sql


# ---- the connection ------------------------------------------------------------------------

class Session:
    def __init__(self, sid):
        self.sid, self.buffer, self.server_seq, self.client_seq, self.packet_id = sid, b"", 0, 0, 0


class Connection(socketserver.BaseRequestHandler):
    def setup(self):
        self.db, self.packet_size, self.sessions = None, 4096, {}

    def receive(self, size):
        data = b""
        while len(data) < size:
            chunk = self.request.recv(size - len(data))
            if not chunk:
                raise ConnectionError
            data += chunk
        return data

    def handle(self):
        plain = Session(None)
        try:
            while True:
                first = self.receive(1)
                if first[0] != 0x53:
                    header = first + self.receive(7)
                    self.take_packet(plain, header + self.receive(struct.unpack(">H", header[2:4])[0] - 8))
                    continue
                _, flags, sid, length, seq, _ = struct.unpack("<BBHIII", first + self.receive(15))
                payload = self.receive(length - 16)
                if flags == SMP_SYN:
                    self.sessions[sid] = Session(sid)
                elif flags == SMP_FIN:
                    self.sessions.pop(sid, None)
                elif flags == SMP_DATA and sid in self.sessions:
                    session = self.sessions[sid]
                    session.client_seq = seq
                    if not self.take_packet(session, payload):
                        self.send_smp(session, SMP_ACK, b"")
        except ConnectionError:
            pass
        finally:
            if self.db:
                self.db.close()

    def take_packet(self, session, packet):
        """Adds a TDS packet to the session's message; returns True once the message was answered."""
        kind, status = packet[0], packet[1]
        session.buffer += packet[8:]
        if not status & 0x01:
            return False
        message, session.buffer = session.buffer, b""
        self.answer(session, kind, message)
        return True

    def send_smp(self, session, flags, payload):
        seq = session.server_seq if flags == SMP_DATA else max(session.server_seq - 1, 0)
        session.server_seq += flags == SMP_DATA
        header = struct.pack("<BBHIII", 0x53, flags, session.sid, 16 + len(payload), seq, session.client_seq + 5)
        self.request.sendall(header + payload)

    def send(self, session, payload):
        size = self.packet_size - 8
        chunks = [payload[i:i + size] for i in range(0, len(payload), size)] or [b""]
        for index, chunk in enumerate(chunks):
            session.packet_id = (session.packet_id + 1) % 256
            last = index == len(chunks) - 1
            packet = struct.pack(">BBHHBB", REPLY, 0x01 if last else 0x00, 8 + len(chunk), 0x33, session.packet_id, 0)
            if session.sid is None:
                self.request.sendall(packet + chunk)
            else:
                self.send_smp(session, SMP_DATA, packet + chunk)

    def answer(self, session, kind, message):
        if kind == PRELOGIN:
            return self.send(session, self.prelogin(message))
        if kind == LOGIN7:
            return self.send(session, self.login(message))
        if kind == ATTENTION:
            return self.send(session, done(DONE_ATTN))
        if self.db is None:
            return self.send(session, error_token(18456, "Not logged in.", 14, self.server.name) + done(DONE_ERROR))
        try:
            if kind == SQL_BATCH:
                sql = message[skip_all_headers(message):].decode("utf-16-le")
                self.send(session, self.execute(sql, {}, 0xFD))
            elif kind == RPC:
                sql, params = read_rpc(message)
                body = self.execute(sql, params, 0xFF)
                self.send(session, body + b"\x79" + struct.pack("<i", 0) + done(DONE_FINAL, 0, 0xFE, 0xE0))
            else:
                raise SqlError(8009, "The stand-in does not take TDS messages of type 0x%02X." % kind)
        except SqlError as e:
            self.send(session, error_token(e.number, str(e), e.severity, self.server.name) + done(DONE_ERROR))

    def prelogin(self, message):
        mars, pos = 0, 0
        while message[pos] != 0xFF:
            option, offset, length = struct.unpack_from(">BHH", message, pos)
            if option == 0x04 and length:
                mars = message[offset]
            pos += 5
        options = [(0x00, bytes([14, 0, 0x0C, 0x1C, 0, 0])), (0x01, b"\x02"), (0x02, b"\x00"), (0x03, b""),
                   (0x04, bytes([mars]))]
        offset, header, data = 5 * len(options) + 1, b"", b""
        for option, value in options:
            header += struct.pack(">BHH", option, offset + len(data), len(value))
            data += value
        return header + b"\xFF" + data

    def login(self, message):
        user, password, database, packet_size = read_login(message)
        if (user, password) != (self.server.user, self.server.password):
            return error_token(18456, "Login failed for user '%s'." % user, 14, self.server.name) + done(DONE_ERROR)
        database = database or "master"
        if not re.fullmatch(r"[\w.-]+", database):
            return error_token(4060, "Cannot open database \"%s\" requested by the login." % database, 11,
                               self.server.name) + done(DONE_ERROR)
        self.db = self.server.open_database(database)
        self.packet_size = packet_size if 512 <= packet_size <= 32767 else 4096
        size = str(self.packet_size)
        ack = bytes([1]) + bytes([0x74, 0x00, 0x00, 0x04]) + b_varchar("Microsoft SQL Server") + bytes([14, 0, 0x0C, 0x1C])
        return (env_change(1, b_varchar(database), b_varchar("master"))
                + env_change(7, bytes([5]) + COLLATION, b"\x00")
                + env_change(4, b_varchar(size), b_varchar(size))
                + struct.pack("<BH", 0xAD, len(ack)) + ack + done(DONE_FINAL))

    def execute(self, sql, params, done_token):
        try:
            cursor = self.db.execute(to_sqlite(sql), params)
            if cursor.description:
                out, count = result_set(self.db, sql, cursor)
                return out + done(DONE_COUNT, count, done_token, 0xC1)
            return done(DONE_COUNT, max(cursor.rowcount, 0), done_token, 0xC5)
        except (sqlite3.Error, ValueError) as e:
            raise SqlError(50000, str(e))


class Server(socketserver.ThreadingTCPServer):
    daemon_threads = True
    allow_reuse_address = True
    name = "STAND-IN"

    def open_database(self, name):
        path = os.path.join(self.data, name + ".sqlite3")
        fresh = not os.path.exists(path)
        db = sqlite3.connect(path, isolation_level=None, check_same_thread=False)
        if fresh:
            with open(self.schema, encoding="utf-8") as schema:
                db.executescript(schema.read())
        return db


def main():
    here = os.path.dirname(os.path.abspath(__file__))
    parser = argparse.ArgumentParser(description="SQL Server stand-in (TDS on 127.0.0.1, SQLite files)")
    parser.add_argument("--port", type=int, required=True)
    parser.add_argument("--user", required=True)
    parser.add_argument("--password", required=True)
    parser.add_argument("--data", required=True, help="folder of the SQLite database files")
    parser.add_argument("--schema", default=os.path.join(here, "..", "..", "src", "Database", "Schema.sql"))
    args = parser.parse_args()
    os.makedirs(args.data, exist_ok=True)
    server = Server(("127.0.0.1", args.port), Connection)
    server.user, server.password, server.data, server.schema = args.user, args.password, args.data, args.schema
    print("SQL Server stand-in listening on 127.0.0.1,%d" % args.port, flush=True)
    server.serve_forever()


if __name__ == "__main__":
    main()
