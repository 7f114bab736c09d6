#!/usr/bin/env bash
# Builds and starts the site on http://localhost:8080/ with what it needs: MariaDB for the accounts,
# the SQL Server stand-in (stubs/SqlServer) for the staff directory, fastcgi-mono-server4 and nginx.
# Mail goes to the pickup folder that src/Web.config names. Run-time files and logs go to .run/.
set -e
cd "$(dirname "$0")"
mkdir -p .run /tmp/terminalhrm-mail
dotnet build src/TerminalHRM.vbproj -v q -nologo
dotnet build stubs/SqlServer/SqlServer.vbproj -v q -nologo

if ! mysqladmin ping > /dev/null 2>&1; then service mariadb start; fi
mysql -e "CREATE USER IF NOT EXISTS 'terminalhrm'@'localhost' IDENTIFIED BY 'terminalhrm';
          GRANT ALL ON terminalhrm.* TO 'terminalhrm'@'localhost';"

started() { [ -f ".run/$1.pid" ] && kill -0 "$(cat ".run/$1.pid")" 2>/dev/null; }
if ! started sqlserver; then
    dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll > .run/sqlserver.log 2>&1 &
    echo $! > .run/sqlserver.pid
fi
if ! started fastcgi; then
    fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9080 > .run/fastcgi.log 2>&1 &
    echo $! > .run/fastcgi.pid
fi
started nginx || nginx -p "$PWD/" -c nginx.conf

# The first request compiles the pages.
for i in $(seq 60); do
    curl -sf -o /dev/null http://localhost:8080/Register.aspx && { echo "http://localhost:8080/Register.aspx"; exit 0; }
    sleep 2
done
echo "the site did not answer; see .run/*.log" >&2; exit 1
