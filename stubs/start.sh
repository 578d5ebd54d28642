#!/bin/bash
# Starts the stand-ins (built beforehand) in the background: the SQL Server stand-in on 127.0.0.1:14330 and
# stubs/Services (SMTP 2525, SendGrid API 5090, CFDI web service 5091, licence service 5092).
cd "$(dirname "$0")/.."
mkdir -p /tmp/minetra
# The Gmail sign-in is not rebuilt: a cached token (one, the tests' values) in the FileDataStore folder stands in
# for it, so CLS_EmailGoogle_BAL opens no browser.
token="$HOME/.credentials/gmail-dotnet-quickstart.json/Google.Apis.Auth.OAuth2.Responses.TokenResponse-user"
if [ ! -f "$token" ]; then
  mkdir -p "$(dirname "$token")"
  echo '{"access_token":"minetra","refresh_token":"minetra"}' > "$token"
fi
up() { (exec 3<>/dev/tcp/127.0.0.1/$1) 2>/dev/null; }
if ! up 14330; then
  dll=$(ls -t stubs/SqlServer/bin/*/net10.0/SqlServer.dll | head -1)
  nohup dotnet "$dll" --port 14330 --data "${MINETRA_DATA:-/tmp/minetra/data}" --schema database/schema.sql > /tmp/minetra/sqlserver.log 2>&1 &
  echo $! > /tmp/minetra/sqlserver.pid
  for i in $(seq 60); do up 14330 && break; sleep 0.5; done
  up 14330 || { echo "SqlServer stand-in did not answer on 14330 (see /tmp/minetra/sqlserver.log)" >&2; exit 1; }
fi
if ! up 5092; then
  dll=$(ls -t stubs/Services/bin/*/net10.0/Services.dll | head -1)
  nohup dotnet "$dll" > /tmp/minetra/services.log 2>&1 &
  echo $! > /tmp/minetra/services.pid
  for i in $(seq 60); do up 5092 && break; sleep 0.5; done
  up 5092 || { echo "stubs/Services did not answer (see /tmp/minetra/services.log)" >&2; exit 1; }
fi
