#!/usr/bin/env bash
# Starts (or restarts) the local mail server of the demos and their tests: Dovecot on 127.0.0.1,
# IMAP 143/993 and POP3 110/995, user "demo", password "demo". Run as root. Each start fills the
# mailbox anew from samples/: Inbox holds every sample (all new), Spam the spam-like ones, Trash
# nothing. The SSL ports use a self-signed certificate for localhost, made once and trusted on this
# machine (system store, and Mono's through ca-certificates-mono).
set -e
here=$(cd "$(dirname "$0")" && pwd)
run=/tmp/mailbee-mailserver
if [ -f "$run/run/master.pid" ] && kill "$(cat "$run/run/master.pid")" 2>/dev/null; then
	while [ -f "$run/run/master.pid" ]; do sleep 0.2; done
fi
mkdir -p "$run"
cp "$here/users" "$run/users"
if [ ! -f "$run/cert.pem" ]; then
	openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj /CN=localhost \
		-addext "subjectAltName=DNS:localhost,IP:127.0.0.1" -keyout "$run/key.pem" -out "$run/cert.pem" 2>/dev/null
	cp "$run/cert.pem" /usr/local/share/ca-certificates/mailbee-demo-localhost.crt
	update-ca-certificates >/dev/null
fi
box="$run/home/demo/Maildir"
rm -rf "$run/home"
mkdir -p "$box"/{cur,new,tmp} "$box"/.Spam/{cur,new,tmp} "$box"/.Trash/{cur,new,tmp}
n=0
for f in "$here"/samples/*.EML; do
	n=$((n + 1))
	cp "$f" "$box/new/$((1700000000 + n)).M${n}P1.localhost"
	case "$f" in *spam*) cp "$f" "$box/.Spam/cur/$((1700000000 + n)).M${n}P1.localhost:2,S" ;; esac
done
chown -R mail:mail "$run/home"
dovecot -c "$here/dovecot.conf" </dev/null >/dev/null 2>&1
for i in $(seq 50); do
	(exec 3<>/dev/tcp/127.0.0.1/143) 2>/dev/null && exit 0
	sleep 0.2
done
echo "the mail server did not start: see $run/dovecot.log" >&2
exit 1
