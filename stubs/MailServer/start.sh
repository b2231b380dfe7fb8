#!/usr/bin/env bash
# Starts the stand-in mail server (MailServer.vb: SMTP on 127.0.0.1 with STARTTLS and a login, keeping each
# message as an .eml file). Makes its certificate (localhost / 127.0.0.1) on first use and installs it into
# Mono's trust store of this user (cert-sync --user), so Mono's SmtpClient accepts the STARTTLS handshake.
# Usage: start.sh FOLDER PORT USER PASSWORD   (messages land in FOLDER/mails; runs in the foreground)
set -eu
here="$(cd "$(dirname "$0")" && pwd)"
folder="$1"; port="$2"; user="$3"; password="$4"
mkdir -p "$folder/mails"
if [ ! -f "$folder/mailserver.pfx" ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 30 -subj "/CN=localhost" \
    -addext "subjectAltName=DNS:localhost,IP:127.0.0.1" \
    -keyout "$folder/mailserver.key" -out "$folder/mailserver.pem" 2>/dev/null
  openssl pkcs12 -export -inkey "$folder/mailserver.key" -in "$folder/mailserver.pem" \
    -out "$folder/mailserver.pfx" -passout pass:mailserver
fi
cert-sync --quiet --user "$folder/mailserver.pem" >/dev/null
dll="$here/bin/MailServer.dll"
if [ ! -f "$dll" ]; then
  dotnet build "$here/MailServer.vbproj" -nologo -v q -o "$here/bin" >/dev/null || { echo "MailServer: build failed" >&2; exit 1; }
fi
export OPENSSL_CONF="$here/openssl-tls1.cnf"
exec dotnet "$dll" "$port" "$folder/mails" "$folder/mailserver.pfx" mailserver "$user" "$password"
