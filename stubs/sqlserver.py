#!/usr/bin/python3
"""Stand-in for Microsoft SQL Server, for SQLBakLite's tests and tries.

Speaks just enough TDS (PRELOGIN, LOGIN7 in the clear, SQL batches) to answer
what the program sends, and nothing more:

  select serverproperty('edition')      -> the --edition text (other names: NULL)
  BACKUP DATABASE [db] TO DISK = N'path' WITH ...
                                        -> copies the database's file to path

Each file in the --data folder is one database, named by the file name without
its extension (DIR/master.mdf is "master").  Anything else gets an error.

  python3 stubs/sqlserver.py --port 14330 --data DIR --user sa --password secret
"""

import argparse
import os
import re
import socketserver
import struct
import sys

# packet types
SQL_BATCH, RPC, ATTENTION, PRELOGIN, LOGIN7, REPLY = 1, 3, 6, 18, 16, 4
# SQL_Latin1_General_CP1_CI_AS
COLLATION = bytes([0x09, 0x04, 0xD0, 0x00, 0x34])
DONE_ERROR, DONE_COUNT, DONE_ATTN = 0x02, 0x10, 0x20

args = None


# ---- token builders -------------------------------------------------------

def b_varchar(s):
    data = s.encode('utf-16-le')
    return bytes([len(data) // 2]) + data


def us_varchar(s):
    data = s.encode('utf-16-le')
    return struct.pack('<H', len(data) // 2) + data


def message(token, number, cls, text, state=1):
    body = (struct.pack('<iBB', number, state, cls) + us_varchar(text)
            + b_varchar('localhost') + b_varchar('') + struct.pack('<i', 1))
    return bytes([token]) + struct.pack('<H', len(body)) + body


def error(number, cls, text):
    return message(0xAA, number, cls, text)


def info(number, text):
    return message(0xAB, number, 0, text)


def done(status=0, count=0, token=0xFD):
    return bytes([token]) + struct.pack('<HHQ', status, 0, count)


def envchange(kind, new, old=''):
    if kind == 7:                                   # collation: B_VARBYTE
        body = bytes([kind, len(new)]) + new + bytes([0])
    else:
        body = bytes([kind]) + b_varchar(new) + b_varchar(old)
    return bytes([0xE3]) + struct.pack('<H', len(body)) + body


def version_numbers():
    major, minor, build = (int(x) for x in (args.version.split('.') + ['0', '0'])[:3])
    return major, minor, build


def loginack():
    major, minor, build = version_numbers()
    # TDS version a real server of that release answers with (big-endian on the wire)
    tds = 0x74000004 if major >= 11 else 0x730B0003 if major == 10 else 0x72090002
    body = (bytes([1]) + struct.pack('>I', tds) + b_varchar('Microsoft SQL Server')
            + bytes([major, minor, build >> 8, build & 0xFF]))
    return bytes([0xAD]) + struct.pack('<H', len(body)) + body


def one_value(value):
    """Result set of one row, one unnamed nvarchar(128) column."""
    meta = (bytes([0x81]) + struct.pack('<HIH', 1, 0, 0x0001)      # count, usertype, nullable
            + bytes([0xE7]) + struct.pack('<H', 256) + COLLATION + b_varchar(''))
    if value is None:
        row = bytes([0xD1]) + struct.pack('<H', 0xFFFF)
    else:
        data = value.encode('utf-16-le')
        row = bytes([0xD1]) + struct.pack('<H', len(data)) + data
    return meta + row + done(DONE_COUNT, 1)


# ---- databases ------------------------------------------------------------

def find_database(name):
    """Path of the file holding database `name` (case-insensitive), and its proper name."""
    for f in sorted(os.listdir(args.data)):
        path = os.path.join(args.data, f)
        base = os.path.splitext(f)[0]
        if os.path.isfile(path) and base.lower() == name.lower():
            return path, base
    return None, None


# ---- SQL batches ----------------------------------------------------------

SERVERPROPERTY = re.compile(r"^\s*select\s+serverproperty\s*\(\s*N?'((?:[^']|'')*)'\s*\)\s*;?\s*$",
                            re.I | re.S)
OPTION = r"\w+(?:\s*=\s*(?:N?'(?:[^']|'')*'|\d+))?"
BACKUP = re.compile(r"^\s*backup\s+database\s+\[((?:[^\]]|\]\])+)\]\s*to\s+disk\s*=\s*N?'((?:[^']|'')*)'"
                    r"(?:\s*with\s+" + OPTION + r"(?:\s*,\s*" + OPTION + r")*)?\s*;?\s*$", re.I | re.S)


def backup(name, path):
    source, proper = find_database(name)
    if source is None:
        return (error(911, 16, "Database '%s' does not exist. Make sure that the name is "
                      "entered correctly." % name)
                + error(3013, 16, 'BACKUP DATABASE is terminating abnormally.') + done(DONE_ERROR))
    try:
        with open(source, 'rb') as f:
            data = f.read()
        with open(path, 'wb') as f:
            f.write(data)
    except OSError as e:
        why = ('5(Access is denied.)' if isinstance(e, PermissionError)
               else '3(The system cannot find the path specified.)')
        return (error(3201, 16, "Cannot open backup device '%s'. Operating system error %s."
                      % (path, why))
                + error(3013, 16, 'BACKUP DATABASE is terminating abnormally.') + done(DONE_ERROR))
    pages = max(1, len(data) // 8192)
    out = b''.join(info(3211, '%d percent processed.' % p) for p in range(10, 101, 10))
    out += info(4035, "Processed %d pages for database '%s', file '%s' on file 1."
                % (pages, proper, proper))
    out += info(3014, 'BACKUP DATABASE successfully processed %d pages in 0.010 seconds '
                '(%.3f MB/sec).' % (pages, pages * 8192 / 1048576 / 0.01))
    return out + done()


def run_batch(sql):
    if not sql.strip():
        return done()
    m = SERVERPROPERTY.match(sql)
    if m:
        prop = m.group(1).replace("''", "'")
        return one_value(args.edition if prop.strip().lower() == 'edition' else None)
    m = BACKUP.match(sql)
    if m:
        return backup(m.group(1).replace(']]', ']'), m.group(2).replace("''", "'"))
    near = sql.split()[0]
    return error(102, 15, "Incorrect syntax near '%s'." % near) + done(DONE_ERROR)


def rpc(data):
    at = struct.unpack_from('<I', data, 0)[0]                   # ALL_HEADERS
    length = struct.unpack_from('<H', data, at)[0]
    if length == 0xFFFF:
        name = 'procedure id %d' % struct.unpack_from('<H', data, at + 2)[0]
    else:
        name = data[at + 2:at + 2 + 2 * length].decode('utf-16-le')
    return (error(2812, 16, "Could not find stored procedure '%s'." % name)
            + done(DONE_ERROR, token=0xFE))


# ---- LOGIN7 ---------------------------------------------------------------

def login_field(data, at):
    offset, length = struct.unpack_from('<HH', data, at)
    return data[offset:offset + 2 * length]


def unscramble(raw):
    return bytes((((b ^ 0xA5) << 4) & 0xF0) | ((b ^ 0xA5) >> 4) for b in raw)


def login(data):
    """Answer to a LOGIN7 message, and whether the login succeeded."""
    packet_size = struct.unpack_from('<I', data, 8)[0]
    user = login_field(data, 40).decode('utf-16-le')
    password = unscramble(login_field(data, 44)).decode('utf-16-le')
    database = login_field(data, 68).decode('utf-16-le') or 'master'
    print('login %r to %r, TDS 0x%08X' % (user, database, struct.unpack_from('<I', data, 4)[0]),
          file=sys.stderr, flush=True)
    if user != args.user or password != args.password:
        return error(18456, 14, "Login failed for user '%s'." % user) + done(DONE_ERROR), False
    _, name = find_database(database)
    if name is None:
        return (error(4060, 11, 'Cannot open database "%s" requested by the login. '
                      'The login failed.' % database) + done(DONE_ERROR)), False
    return (envchange(1, name, 'master') + envchange(7, COLLATION)
            + envchange(2, 'us_english') + loginack()
            + envchange(4, str(packet_size), '4096') + done()), True


def prelogin_reply():
    major, minor, build = version_numbers()
    options = [(0, bytes([major, minor, build >> 8, build & 0xFF, 0, 0])),   # VERSION
               (1, bytes([2])),                                             # ENCRYPT_NOT_SUP
               (2, bytes([0])),                                             # INSTOPT
               (3, b''),                                                    # THREADID
               (4, bytes([0]))]                                             # MARS off
    offset = 5 * len(options) + 1
    head, body = b'', b''
    for kind, value in options:
        head += struct.pack('>BHH', kind, offset + len(body), len(value))
        body += value
    return head + b'\xff' + body


# ---- connection -----------------------------------------------------------

class Connection(socketserver.BaseRequestHandler):

    def read_exact(self, n):
        data = b''
        while len(data) < n:
            chunk = self.request.recv(n - len(data))
            if not chunk:
                raise EOFError
            data += chunk
        return data

    def read_message(self):
        """Packets up to end-of-message; returns (type, payload)."""
        payload = b''
        while True:
            kind, status, length = struct.unpack('>BBH', self.read_exact(8)[:4])
            payload += self.read_exact(length - 8)
            if status & 0x01:                       # EOM; other bits (reset connection) ignored
                return kind, payload

    def send(self, data, size=4096):
        chunk = size - 8
        parts = [data[i:i + chunk] for i in range(0, len(data), chunk)] or [b'']
        for i, part in enumerate(parts):
            eom = 1 if i == len(parts) - 1 else 0
            self.request.sendall(struct.pack('>BBHHBB', REPLY, eom, len(part) + 8, 0, i + 1, 0)
                                 + part)

    def handle(self):
        size = 4096
        try:
            while True:
                kind, data = self.read_message()
                if kind == PRELOGIN:
                    self.send(prelogin_reply())
                elif kind == LOGIN7:
                    reply, ok = login(data)
                    self.send(reply)
                    if not ok:
                        return
                    size = max(512, min(32767, struct.unpack_from('<I', data, 8)[0]))
                elif kind == SQL_BATCH:
                    skip = struct.unpack_from('<I', data, 0)[0]      # ALL_HEADERS
                    self.send(run_batch(data[skip:].decode('utf-16-le')), size)
                elif kind == ATTENTION:
                    self.send(done(DONE_ATTN), size)
                elif kind == RPC:
                    self.send(rpc(data), size)
                else:
                    return
        except (EOFError, ConnectionError):
            pass


class Server(socketserver.ThreadingTCPServer):
    allow_reuse_address = True
    daemon_threads = True


def main():
    global args
    parser = argparse.ArgumentParser(description='Stand-in SQL Server (TDS) for SQLBakLite tests.')
    parser.add_argument('--port', type=int, required=True)
    parser.add_argument('--data', required=True, help='folder whose files are the databases')
    parser.add_argument('--user', required=True)
    parser.add_argument('--password', required=True)
    parser.add_argument('--version', default='10.50.1600')
    parser.add_argument('--edition', default='Express Edition')
    parser.add_argument('--host', default='127.0.0.1')
    args = parser.parse_args()
    with Server((args.host, args.port), Connection) as server:
        host, port = server.server_address[:2]
        print('listening on %s,%d' % (host, port), flush=True)
        try:
            server.serve_forever()
        except KeyboardInterrupt:
            pass


if __name__ == '__main__':
    main()
