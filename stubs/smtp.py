#!/usr/bin/python3
"""Stand-in for the mail server that EmailSender sends through: aiosmtpd, a real SMTP server.

Listens on 127.0.0.1:SMTP_PORT (2525), stores each message in the maildir SMTP_MAILDIR
(/tmp/maildir), accepts AUTH with SMTP_USER and SMTP_PASSWORD (mailer, secret) and offers
STARTTLS with the certificate SMTP_CERT and key SMTP_KEY that stubs/start makes.
"""
import os
import ssl
import threading

from aiosmtpd.controller import Controller
from aiosmtpd.handlers import Mailbox
from aiosmtpd.smtp import AuthResult, LoginPassword

user = os.environ.get("SMTP_USER", "mailer").encode()
password = os.environ.get("SMTP_PASSWORD", "secret").encode()


def authenticate(server, session, envelope, mechanism, auth_data):
    ok = isinstance(auth_data, LoginPassword) and (auth_data.login, auth_data.password) == (user, password)
    return AuthResult(success=ok, handled=False)


tls = ssl.create_default_context(ssl.Purpose.CLIENT_AUTH)
# Mono's TLS client offers only signature algorithms that OpenSSL refuses above security level 0.
tls.set_ciphers("DEFAULT:@SECLEVEL=0")
tls.load_cert_chain(os.environ["SMTP_CERT"], os.environ["SMTP_KEY"])
controller = Controller(Mailbox(os.environ.get("SMTP_MAILDIR", "/tmp/maildir")),
                        hostname="127.0.0.1", port=int(os.environ.get("SMTP_PORT", "2525")),
                        authenticator=authenticate, auth_require_tls=False, tls_context=tls)
controller.start()
threading.Event().wait()
