#!/usr/bin/env bash
# Stand-in for the SMTP provider's mail server the program sends through: Debian's python3-aiosmtpd,
# listening on 127.0.0.1:25 and storing each message it receives in the Maildir folder $MAILBOX
# (default: ./mailbox). Usage: stubs/mailserver.sh COMMAND [ARG...]
# Runs COMMAND as root with the program's SMTP host name pointed at 127.0.0.1 through its own copy of
# /etc/hosts in a private mount namespace (the machine's /etc/hosts is left alone), then stops the server.
set -u
export MAILBOX=$(realpath -m "${MAILBOX:-mailbox}")
hosts=$(mktemp)
{ cat /etc/hosts; echo "127.0.0.1 auth.smtp.oneandone.co.uk"; } > "$hosts"
/usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:25 -c aiosmtpd.handlers.Mailbox "$MAILBOX" &
server=$!
for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/25) 2>/dev/null && break; sleep 0.2; done
unshare -m sh -c 'mount --bind "$0" /etc/hosts && exec "$@"' "$hosts" "$@"
rc=$?
kill "$server"; rm -f "$hosts"
exit $rc
