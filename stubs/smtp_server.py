#!/usr/bin/python3
# Stand-in for the mail server: an SMTP server for trying and testing prjMail here, not part of
# the program. Run it with Debian's /usr/bin/python3 (python3-aiosmtpd, openssl, cert-sync):
#   /usr/bin/python3 stubs/smtp_server.py PORT USER PASSWORD MAILDIR
# It listens on 127.0.0.1:PORT, requires STARTTLS, accepts AUTH LOGIN and PLAIN only for USER and
# PASSWORD, and writes each message it receives, its envelope recipients first, as one file into
# MAILDIR. At its start it makes a test CA and a certificate for localhost, and adds the CA to
# Mono's trust store so that the program's certificate check passes.
import os, ssl, subprocess, sys, tempfile, time, warnings

from aiosmtpd.controller import Controller
from aiosmtpd.smtp import AuthResult

warnings.simplefilter("ignore", DeprecationWarning)  # aiosmtpd's own, and TLS 1.0 that Mono needs
port, user, password, maildir = int(sys.argv[1]), sys.argv[2], sys.argv[3], sys.argv[4]


def make_certificate(folder):
    def openssl(*args):
        subprocess.run(["openssl", *args], cwd=folder, check=True, capture_output=True)
    openssl("req", "-x509", "-newkey", "rsa:2048", "-nodes", "-days", "30", "-subj", "/CN=prjMail test CA %d" % time.time(),
            "-keyout", "ca.key", "-out", "ca.crt")
    openssl("req", "-newkey", "rsa:2048", "-nodes", "-subj", "/CN=localhost", "-keyout", "server.key", "-out", "server.csr")
    with open(os.path.join(folder, "san.ext"), "w") as f:
        f.write("subjectAltName=DNS:localhost,IP:127.0.0.1\n")
    openssl("x509", "-req", "-in", "server.csr", "-CA", "ca.crt", "-CAkey", "ca.key", "-CAcreateserial",
            "-days", "30", "-sha256", "-extfile", "san.ext", "-out", "server.crt")
    subprocess.run(["cert-sync", "--user", os.path.join(folder, "ca.crt")], check=True, capture_output=True)
    # Mono's TLS client offers only old protocols and signature algorithms.
    context = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
    context.minimum_version = ssl.TLSVersion.TLSv1
    context.set_ciphers("DEFAULT:@SECLEVEL=0")
    context.load_cert_chain(os.path.join(folder, "server.crt"), os.path.join(folder, "server.key"))
    return context


def authenticate(server, session, envelope, mechanism, auth_data):
    ok = auth_data.login.decode() == user and auth_data.password.decode() == password
    return AuthResult(success=ok, handled=False)


class MailWriter:
    count = 0

    async def handle_DATA(self, server, session, envelope):
        MailWriter.count += 1
        name = os.path.join(maildir, "%d-%03d.eml" % (time.time() * 1000, MailWriter.count))
        with open(name + ".part", "wb") as f:
            for rcpt in envelope.rcpt_tos:
                f.write(b"X-Envelope-To: " + rcpt.encode() + b"\r\n")
            f.write(envelope.original_content)
        os.rename(name + ".part", name)
        return "250 Message accepted"


os.makedirs(maildir, exist_ok=True)
controller = Controller(MailWriter(), hostname="127.0.0.1", port=port, authenticator=authenticate,
                        auth_required=True, auth_require_tls=True, require_starttls=True,
                        tls_context=make_certificate(tempfile.mkdtemp(prefix="smtp-stand-in-")))
controller.start()
print("ready", flush=True)
try:
    while True:
        time.sleep(3600)
except KeyboardInterrupt:
    controller.stop()
