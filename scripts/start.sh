#!/usr/bin/env bash
# Serves DynSave.aspx: builds the page (src/App.vbproj) and the sign-in stand-in (stubs/), loads the
# database (scripts/setup-db.sh; SKIP_DB=1 keeps it), lays out site/ (bin/, Scripts/, CSS/), starts
# fastcgi-mono-server4 and nginx on 127.0.0.1 in the background and prints the sign-in URL.
#   scripts/start.sh [HTTP_PORT]      start (HTTP_PORT default 8080; FCGI_PORT default HTTP_PORT+1000)
#   scripts/start.sh stop [HTTP_PORT] stop what was started on that port
# The ports can also come from the environment (HTTP_PORT, FCGI_PORT). Logs: obj/run-<port>/.
set -euo pipefail
cd "$(dirname "$0")/.."
ROOT=$PWD
ACTION=start
if [ "${1:-}" = stop ]; then ACTION=stop; shift; fi
HTTP_PORT=${1:-${HTTP_PORT:-8080}}
FCGI_PORT=${FCGI_PORT:-$((HTTP_PORT + 1000))}
RUN=$ROOT/obj/run-$HTTP_PORT
SITE=$ROOT/site

stop() {
    if [ -f "$RUN/nginx.pid" ]; then kill "$(cat "$RUN/nginx.pid")" 2>/dev/null || true; rm -f "$RUN/nginx.pid"; fi
    if [ -f "$RUN/fastcgi.pid" ]; then kill "$(cat "$RUN/fastcgi.pid")" 2>/dev/null || true; rm -f "$RUN/fastcgi.pid"; fi
}
if [ $ACTION = stop ]; then stop; echo "Stopped the site on port $HTTP_PORT."; exit 0; fi
stop

dotnet build src/App.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build stubs/SignIn.vbproj -nologo -v q -clp:ErrorsOnly
[ "${SKIP_DB:-}" = 1 ] || scripts/setup-db.sh
[ -f node_modules/php-date-formatter/js/php-date-formatter.min.js ] && [ -d node_modules/jquery-datetimepicker ] || npm ci --no-audit --no-fund

mkdir -p "$SITE/bin" "$SITE/Scripts" "$SITE/CSS" "$RUN"
cp src/bin/Debug/net48/*.dll stubs/bin/Debug/net48/SignIn.dll "$SITE/bin/"
cp node_modules/jquery/dist/jquery.min.js node_modules/php-date-formatter/js/php-date-formatter.min.js \
    node_modules/jquery-mousewheel/jquery.mousewheel.js node_modules/jquery-datetimepicker/build/jquery.datetimepicker.min.js "$SITE/Scripts/"
cp node_modules/jquery-datetimepicker/build/jquery.datetimepicker.min.css "$SITE/CSS/jquery.datetimepicker.css"

MONO_IOMAP=all setsid fastcgi-mono-server4 /applications=/:"$SITE" /socket=tcp:127.0.0.1:"$FCGI_PORT" \
    /logfile="$RUN/fastcgi.log" /loglevels=Standard >"$RUN/fastcgi.out" 2>&1 </dev/null &
echo $! >"$RUN/fastcgi.pid"
sed -e "s|@RUN@|$RUN|g" -e "s|@SITE@|$SITE|g" -e "s|@HTTP_PORT@|$HTTP_PORT|g" -e "s|@FCGI_PORT@|$FCGI_PORT|g" \
    scripts/nginx.conf >"$RUN/nginx.conf"
nginx -q -p "$RUN" -c "$RUN/nginx.conf" -e "$RUN/nginx-error.log"

BASE=http://127.0.0.1:$HTTP_PORT
for _ in $(seq 90); do
    code=$(curl -s -o /dev/null -w '%{http_code}' "$BASE/SignIn.ashx" || true)
    [ "$code" = 200 ] && break
    sleep 1
done
if [ "$code" != 200 ]; then echo "The site did not answer (HTTP $code); see $RUN/" >&2; stop; exit 1; fi
echo "Site: $BASE (stop: scripts/start.sh stop $HTTP_PORT)"
echo "Sign in: $BASE/SignIn.ashx?user=U001&ReturnUrl=%2FDynSave.aspx%3FFormCode%3DF001%26IPNO%3DIP0001%26PT_NO%3DP0001%26DoCode%3DD001%26OPIP%3DIP"
