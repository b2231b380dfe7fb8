#!/usr/bin/env bash
# Starts the stand-in mail server (MailServer.vb: SMTP on 127.0.0.1 with STARTTLS and a login, keeping each
# message as an .eml file). Makes its certificate (localhost) once per user in ~/.cache/alterel-mailserver and
# installs it into Mono's trust store of this user (cert-sync --user), so Mono's SmtpClient accepts the STARTTLS
# handshake. One certificate per user: Mono's store finds a certificate by its subject, so a new one with the same
# subject would not be trusted. Clients must connect to "localhost" (Mono does not match IP addresses).
# Usage: start.sh FOLDER PORT USER PASSWORD   (messages land in FOLDER/mails; runs in the foreground)
set -eu
here="$(cd "$(dirname "$0")" && pwd)"
folder="$1"; port="$2"; user="$3"; password="$4"
mkdir -p "$folder/mails"
certs="${XDG_CACHE_HOME:-$HOME/.cache}/alterel-mailserver"
if [ ! -f "$certs/mailserver.pfx" ]; then
  mkdir -p "$certs"
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/O=ALTEREL Stand-in Mailserver/CN=localhost" \
    -addext "subjectAltName=DNS:localhost,IP:127.0.0.1" \
    -keyout "$certs/mailserver.key" -out "$certs/mailserver.pem" 2>/dev/null
  openssl pkcs12 -export -inkey "$certs/mailserver.key" -in "$certs/mailserver.pem" \
    -out "$certs/mailserver.pfx" -passout pass:mailserver
fi
cert-sync --quiet --user "$certs/mailserver.pem" >/dev/null
dll="$here/bin/MailServer.dll"
if [ ! -f "$dll" ]; then
  dotnet build "$here/MailServer.vbproj" -nologo -v q -o "$here/bin" >/dev/null || { echo "MailServer: build failed" >&2; exit 1; }
fi
export OPENSSL_CONF="$here/openssl-tls1.cnf"
exec dotnet "$dll" "$port" "$folder/mails" "$certs/mailserver.pfx" mailserver "$user" "$password"
