#!/usr/bin/env bash
# ./build.sh setup | build | test | sqlserver | gateway | smtp | demo [/debug]
# setup installs what a fresh Debian machine lacks; test builds everything and runs the tests.
set -euo pipefail
cd "$(dirname "$0")"
export DOTNET_CLI_UI_LANGUAGE=en DOTNET_NOLOGO=1 DOTNET_CLI_TELEMETRY_OPTOUT=1
export LANG=ru_RU.WINDOWS-1251 MONO_IOMAP=all
export CERTS="$HOME/.soldaro-standin" SQLSTANDIN_PFX="$HOME/.soldaro-standin/server.pfx"

setup() {
  local need=""
  command -v mono >/dev/null || need="$need mono-complete"
  command -v xvfb-run >/dev/null || need="$need xvfb xauth"
  command -v localedef >/dev/null || need="$need locales"
  /usr/bin/python3 -c "import aiosmtpd" 2>/dev/null || need="$need python3-aiosmtpd"
  if [ -n "$need" ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need libsqlite3-0 >/dev/null
  fi
  # Mono takes Encoding.Default from the locale's code set, and knows CP1251 only as WINDOWS-1251.
  if ! locale -a 2>/dev/null | grep -qi '^ru_RU.windows1251$'; then
    local t; t=$(mktemp -d)
    zcat /usr/share/i18n/charmaps/CP1251.gz | sed 's/^<code_set_name>.*/<code_set_name> WINDOWS-1251/' > "$t/WINDOWS-1251"
    localedef -i ru_RU -f "$t/WINDOWS-1251" ru_RU.WINDOWS-1251 || true
  fi
  # The SQL Server stand-in's certificate (CN and SAN localhost, 127.0.0.1), trusted by Mono, so that
  # Encrypt=True with TrustServerCertificate=False validates as against a real server.
  if [ ! -f "$CERTS/server.pfx" ]; then
    mkdir -p "$CERTS"
    openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=localhost" \
      -addext "subjectAltName=DNS:localhost,IP:127.0.0.1" -keyout "$CERTS/key.pem" -out "$CERTS/cert.pem" 2>/dev/null
    openssl pkcs12 -export -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 -passout pass: \
      -inkey "$CERTS/key.pem" -in "$CERTS/cert.pem" -out "$CERTS/server.pfx"
    cert-sync --quiet --user "$CERTS/cert.pem" >/dev/null
  fi
}

build() {
  dotnet build tests/tests.vbproj -v q -nologo
  dotnet build example/example.vbproj -v q -nologo
}

# The SQL Server stand-in on localhost,14330 (login sa, password Secret1!) with a ready "tasks" database.
sqlserver() {
  exec mono stubs/SqlServer/bin/Debug/net48/SqlServerStandIn.exe 14330 "$CERTS/data" sa 'Secret1!' "$SQLSTANDIN_PFX" \
    "tasks=src/SQL/tasks.sql,stubs/SqlServer/demo.sql"
}

# A real SMTP server (Debian's python3-aiosmtpd) on 127.0.0.1:2525; each message it receives is a
# file in $CERTS/mail/new.
smtp() {
  exec /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:2525 -c aiosmtpd.handlers.Mailbox "$CERTS/mail"
}

case "${1:-test}" in
  setup) setup ;;
  build) setup; build ;;
  test)
    setup; build
    http_proxy=http://127.0.0.1:18080 xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test tests/tests.vbproj --no-build -v q --logger "console;verbosity=normal" ;;
  sqlserver) sqlserver ;;
  gateway) exec mono stubs/Gateway/bin/Debug/net48/GatewayStandIn.exe 18080 stubs/Gateway ;;
  smtp) smtp ;;
  demo)
    setup; build
    sqlserver & server=$!
    smtp & mail=$!
    trap 'kill $server $mail' EXIT
    sleep 2
    mono example/bin/Debug/net48/soldaro.example.exe "${@:2}" ;;
  *) echo "usage: $0 setup|build|test|sqlserver|gateway|smtp|demo [/debug]" >&2; exit 2 ;;
esac
