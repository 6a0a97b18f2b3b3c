# Stand-in for the mail server the services send through: Debian's aiosmtpd on 127.0.0.1:2525 with STARTTLS
# (TLS 1.0 allowed, since Mono's SmtpClient offers no more) and any login accepted; each mail received is stored in
# the Maildir given as the first argument (default /tmp/tellatra_smtp). The certificate is made by scripts/setup.sh.
import ssl, sys, time
from aiosmtpd.controller import Controller
from aiosmtpd.handlers import Mailbox
from aiosmtpd.smtp import AuthResult

context = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
context.minimum_version = ssl.TLSVersion.TLSv1
context.set_ciphers("DEFAULT:@SECLEVEL=0")
context.load_cert_chain("/etc/tellatra/smtp-cert.pem", "/etc/tellatra/smtp-key.pem")
Controller(Mailbox(sys.argv[1] if len(sys.argv) > 1 else "/tmp/tellatra_smtp"), hostname="127.0.0.1", port=2525,
           tls_context=context, authenticator=lambda *args: AuthResult(success=True)).start()
time.sleep(10 ** 9)
