#!/usr/bin/env bash
# Stand-in for the SMTP provider's mail server the program sends through: Debian's python3-aiosmtpd,
# listening on 127.0.0.1:25, requiring STARTTLS with a certificate made for the program's SMTP host name
# and a login with the provider's account the program holds, and storing each message it receives in the
# Maildir folder $MAILBOX (default: ./mailbox).
# Usage: stubs/mailserver.sh COMMAND [ARG...]
# Runs COMMAND as root in a private mount namespace (the machine's files are left alone) where /etc/hosts
# points the program's SMTP host name at 127.0.0.1 and Mono trusts that certificate, then stops the server.
set -u
export MAILBOX=$(realpath -m "${MAILBOX:-mailbox}")
tmp=$(mktemp -d)
{ cat /etc/hosts; echo "127.0.0.1 auth.smtp.oneandone.co.uk"; } > "$tmp/hosts"
openssl req -x509 -newkey rsa:2048 -nodes -days 2 -subj /CN=auth.smtp.oneandone.co.uk -addext subjectAltName=DNS:auth.smtp.oneandone.co.uk \
  -keyout "$tmp/key.pem" -out "$tmp/cert.pem" 2>/dev/null
cp -r /usr/share/.mono/new-certs/Trust "$tmp/trust"
cp "$tmp/cert.pem" "$tmp/trust/$(openssl x509 -in "$tmp/cert.pem" -noout -subject_hash).0"
# Mono's SmtpClient speaks TLS 1.0 only, which the server must then allow.
/usr/bin/python3 -W ignore - "$tmp" <<'PY' &
import logging, signal, ssl, sys, os
from aiosmtpd.controller import Controller
from aiosmtpd.handlers import Mailbox
from aiosmtpd.smtp import AuthResult, LoginPassword
def authenticate(server, session, envelope, mechanism, data):
    account = (b"notify@mailhost.example", b"SMTP_PASSWORD_PLACEHOLDER")
    return AuthResult(success=isinstance(data, LoginPassword) and (data.login, data.password) == account)
tls = ssl.create_default_context(ssl.Purpose.CLIENT_AUTH)
tls.minimum_version = ssl.TLSVersion.TLSv1
tls.set_ciphers("DEFAULT@SECLEVEL=0")
tls.load_cert_chain(sys.argv[1] + "/cert.pem", sys.argv[1] + "/key.pem")
Controller(Mailbox(os.environ["MAILBOX"]), hostname="127.0.0.1", port=25, tls_context=tls, require_starttls=True,
           authenticator=authenticate, auth_required=True).start()
logging.getLogger("mail.log").setLevel(logging.ERROR)
signal.pause()
PY
server=$!
for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/25) 2>/dev/null && break; sleep 0.2; done
unshare -m sh -c 'mount --bind "$0/hosts" /etc/hosts && mount --bind "$0/trust" /usr/share/.mono/new-certs/Trust && exec "$@"' "$tmp" "$@"
rc=$?
kill "$server"; rm -rf "$tmp"
exit $rc
