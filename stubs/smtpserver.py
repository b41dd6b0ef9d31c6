#!/usr/bin/python3
"""Stand-in for the mail server that SQLBakLite sends its reports through, for its tests and tries.

Debian's aiosmtpd on HOST:PORT (submission, 587) with STARTTLS and AUTH both required, as a
mail provider asks: a mail is taken only over TLS from the one user with the right password,
and kept as a file in MAILDIR/new.  The certificate, self-signed for HOST, is made with openssl
(key in CERT.key) when CERT is missing; the client must trust it (see stubs/start.sh).

  python3 stubs/smtpserver.py --port 587 --mail MAILDIR --cert CERT --user USER --password PSW
"""

import argparse
import os
import ssl
import subprocess
import threading

from aiosmtpd.controller import Controller
from aiosmtpd.handlers import Mailbox
from aiosmtpd.smtp import AuthResult, LoginPassword

p = argparse.ArgumentParser()
p.add_argument("--host", default="localhost")
p.add_argument("--port", type=int, default=587)
p.add_argument("--mail", required=True)
p.add_argument("--cert", required=True, help="PEM certificate; its key is kept in CERT.key")
p.add_argument("--user", required=True)
p.add_argument("--password", required=True)
args = p.parse_args()

if not os.path.exists(args.cert):
    subprocess.run(["openssl", "req", "-x509", "-newkey", "rsa:2048", "-nodes", "-days", "3650",
                    "-subj", f"/CN={args.host}", "-addext", f"subjectAltName=DNS:{args.host}",
                    "-keyout", args.cert + ".key", "-out", args.cert], check=True, capture_output=True)


def authenticate(server, session, envelope, mechanism, data):
    return AuthResult(success=isinstance(data, LoginPassword)
                      and data.login.decode() == args.user and data.password.decode() == args.password,
                      handled=False)


tls = ssl.create_default_context(ssl.Purpose.CLIENT_AUTH)
# Mono's SmtpClient speaks no TLS above 1.1, which OpenSSL 3 refuses at its default level.
tls.set_ciphers("DEFAULT:@SECLEVEL=0")
tls.load_cert_chain(args.cert, args.cert + ".key")
Controller(Mailbox(args.mail), hostname=args.host, port=args.port, tls_context=tls, require_starttls=True,
           authenticator=authenticate, auth_required=True).start()
print(f"listening on {args.host}:{args.port}", flush=True)
threading.Event().wait()
