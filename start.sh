#!/usr/bin/env bash
# Builds GaldaRio, makes its database from _database/GaldaRio.sql when it is missing, and serves the
# site on http://127.0.0.1:8080/, with the SMS provider stand-in on http://127.0.0.1:8081/ and the
# mail stand-in on 127.0.0.1:2525 (what it receives goes to .run/mail.log), and GarteRel's example
# on http://127.0.0.1:8082/, until Ctrl-C stops them.
set -e
here=$(cd "$(dirname "$0")" && pwd)
site="$here/GaldaRio"
run="$here/.run"
export MONO_IOMAP=all
dotnet build "$here/GaldaRio.slnx" -nologo -v q
[ -f "$site/_database/GaldaRio.db" ] || sqlite3 "$site/_database/GaldaRio.db" < "$site/_database/GaldaRio.sql"
mkdir -p "$run"
sed "s#@HERE@#$here#g; s#@RUN@#$run#g" "$here/nginx.conf" > "$run/nginx.conf"
pids=()
trap 'kill "${pids[@]}" 2>/dev/null; wait' EXIT
trap 'exit 0' INT TERM
fastcgi-mono-server4 /applications=/:"$site" /socket=tcp:127.0.0.1:9000 > "$run/site.log" 2>&1 &
pids+=($!)
fastcgi-mono-server4 /applications=/:"$here/stubs/SmsGateway" /socket=tcp:127.0.0.1:9001 > "$run/gateway.log" 2>&1 &
pids+=($!)
fastcgi-mono-server4 /applications=/:"$here/GarteRelExample" /socket=tcp:127.0.0.1:9002 > "$run/example.log" 2>&1 &
pids+=($!)
python3 -u -m smtpd -n -c DebuggingServer 127.0.0.1:2525 > "$run/mail.log" 2>&1 &
pids+=($!)
nginx -p "$run" -c "$run/nginx.conf" -g 'daemon off;' &
pids+=($!)
echo "GaldaRio: http://127.0.0.1:8080/ (Ctrl-C stops it)"
wait
