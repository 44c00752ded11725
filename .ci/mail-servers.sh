#!/bin/sh
# Mail servers for the tests of 001_EvvelioNetMail (IMAP, POP3 and SMTP clients), all on 127.0.0.1:
#   Debian's dovecot: IMAP 1143 (STARTTLS offered), IMAPS 1993, POP3 1110, POP3S 1995;
#   Debian's python3-aiosmtpd: SMTP 1025 (STARTTLS, AUTH after it), SMTPS 1465 (implicit TLS).
# One user "mailtest" with password 'mail pass "1' (a space and a quote, to exercise quoting),
# Maildir under /var/lib/mail-test/mailtest. SMTP hands every accepted message to dovecot-lda, so
# IMAP and POP3 see what SMTP delivered. Self-signed certificate: /etc/mail-test/cert.pem.
# Idempotent: installs packages only when missing, starts each server only when its port does
# not answer, then waits until all ports answer. Run as root.
set -e
CONF=/etc/mail-test
DATA=/var/lib/mail-test
PY=/usr/bin/python3
export DEBIAN_FRONTEND=noninteractive
if [ ! -x /usr/lib/dovecot/imap ] || [ ! -x /usr/lib/dovecot/pop3 ] || ! $PY -c 'import aiosmtpd' 2>/dev/null \
   || ! command -v openssl >/dev/null; then
  apt-get update -q
  apt-get install -y -q dovecot-imapd dovecot-pop3d python3-aiosmtpd openssl
fi
id mailtest >/dev/null 2>&1 || useradd --system --home-dir "$DATA/mailtest" --shell /usr/sbin/nologin mailtest
mkdir -p "$CONF" "$DATA/mailtest" "$DATA/state"
chown mailtest:mailtest "$DATA/mailtest"
if [ ! -f "$CONF/cert.pem" ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=localhost" \
    -keyout "$CONF/key.pem" -out "$CONF/cert.pem" >/dev/null 2>&1
  chmod 600 "$CONF/key.pem"
fi
cat > "$CONF/passwd" <<'EOF'
mailtest:{PLAIN}mail pass "1::::::
EOF
cat > "$CONF/dovecot.conf" <<EOF
protocols = imap pop3
listen = 127.0.0.1
instance_name = mail-test
base_dir = /run/mail-test-dovecot
state_dir = $DATA/state
log_path = /var/log/mail-test-dovecot.log
ssl = yes
ssl_cert = <$CONF/cert.pem
ssl_key = <$CONF/key.pem
disable_plaintext_auth = no
auth_mechanisms = plain login
first_valid_uid = 1
mail_location = maildir:~/Maildir
pop3_uidl_format = %08Xu%08Xv
passdb {
  driver = passwd-file
  args = $CONF/passwd
}
userdb {
  driver = static
  args = uid=mailtest gid=mailtest home=$DATA/%u
}
service imap-login {
  inet_listener imap {
    port = 1143
  }
  inet_listener imaps {
    port = 1993
    ssl = yes
  }
}
service pop3-login {
  inet_listener pop3 {
    port = 1110
  }
  inet_listener pop3s {
    port = 1995
    ssl = yes
  }
}
EOF
cat > "$CONF/smtpd.py" <<'EOF'
# SMTP server for the tests: aiosmtpd with AUTH PLAIN/LOGIN checked against dovecot's passwd
# file; each accepted message is handed to dovecot-lda for every recipient's local part.
import asyncio, ssl, subprocess, sys, time
from aiosmtpd.controller import Controller
from aiosmtpd.smtp import AuthResult

CONF = "/etc/mail-test"

def users():
    res = {}
    for line in open(CONF + "/passwd", encoding="utf-8"):
        name, rest = line.rstrip("\n").split(":", 1)
        res[name] = rest.split(":", 1)[0].replace("{PLAIN}", "", 1)
    return res

def authenticator(server, session, envelope, mechanism, auth_data):
    ok = False
    try:
        login = auth_data.login.decode("utf-8")
        ok = users().get(login) == auth_data.password.decode("utf-8")
    except Exception:
        pass
    return AuthResult(success=ok, handled=False)   # handled=False: the server answers 535 itself

class Deliver:
    async def handle_RCPT(self, server, session, envelope, address, rcpt_options):
        if address.split("@")[0] not in users():
            return "550 5.1.1 No such user"
        envelope.rcpt_tos.append(address)
        return "250 OK"

    async def handle_DATA(self, server, session, envelope):
        for rcpt in envelope.rcpt_tos:
            p = subprocess.run(["/usr/lib/dovecot/dovecot-lda", "-c", CONF + "/dovecot.conf",
                                "-d", rcpt.split("@")[0], "-f", envelope.mail_from or "<>"],
                               input=envelope.original_content)
            if p.returncode != 0:
                return "451 4.3.0 Delivery failed"
        return "250 OK delivered"

ctx = ssl.create_default_context(ssl.Purpose.CLIENT_AUTH)
ctx.load_cert_chain(CONF + "/cert.pem", CONF + "/key.pem")
port = int(sys.argv[1])
implicit = len(sys.argv) > 2 and sys.argv[2] == "ssl"
# AUTH only over TLS: after STARTTLS, or at once on the implicit-TLS port.
kw = dict(hostname="127.0.0.1", port=port, authenticator=authenticator, auth_require_tls=not implicit)
if implicit:
    kw["ssl_context"] = ctx
else:
    kw["tls_context"] = ctx
Controller(Deliver(), **kw).start()
while True:
    time.sleep(3600)
EOF
answers() {
  $PY -c "import socket,sys; s=socket.socket(); s.settimeout(1); sys.exit(s.connect_ex(('127.0.0.1', $1)))"
}
if ! answers 1143; then
  /usr/sbin/dovecot -c "$CONF/dovecot.conf"
fi
if ! answers 1025; then
  nohup $PY "$CONF/smtpd.py" 1025 >/tmp/mail-test-smtp.log 2>&1 &
fi
if ! answers 1465; then
  nohup $PY "$CONF/smtpd.py" 1465 ssl >/tmp/mail-test-smtps.log 2>&1 &
fi
for p in 1143 1993 1110 1995 1025 1465; do
  n=0
  until answers $p; do
    n=$((n + 1))
    if [ $n -gt 150 ]; then
      echo "mail server on port $p did not start:"
      cat /var/log/mail-test-dovecot.log /tmp/mail-test-smtp*.log 2>/dev/null | tail -30
      exit 1
    fi
    sleep 0.1
  done
done
# MailAgent.exe (a separate process) checks the servers' certificate: trust the test certificate
# machine-wide, for Mono too (cert-sync).
if ! cmp -s /etc/mail-test/cert.pem /usr/local/share/ca-certificates/mail-test.crt; then
  command -v cert-sync >/dev/null || { apt-get update -q; apt-get install -y -q ca-certificates-mono; }
  cp /etc/mail-test/cert.pem /usr/local/share/ca-certificates/mail-test.crt
  update-ca-certificates >/dev/null
  cert-sync --quiet /etc/ssl/certs/ca-certificates.crt
fi
echo "Mail servers on 127.0.0.1: IMAP 1143, IMAPS 1993, POP3 1110, POP3S 1995, SMTP 1025, SMTPS 1465"
