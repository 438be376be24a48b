#!/bin/sh
# Starts the LanroRex web site: fastcgi-mono-server4 running the site in ../src, behind nginx on
# every address of the machine with basic authentication. Stop it with stop.sh.
#
# Environment (all optional):
#   LANROREX_WEB_PORT      port nginx listens on                   default 8080
#   LANROREX_FCGI_PORT     port of fastcgi-mono-server4 (127.0.0.1) default 9000
#   LANROREX_WEB_USER      the log-in nginx accepts; the site looks it up as sec_user.login
#                          (unknown log-ins become GUEST)        default admin
#   LANROREX_WEB_PASSWORD  its password                           default admin
#   LANROREX_RUN_DIR       pid files, logs, password file         default /tmp/lanrorex-web
#   LANROREX_WEB_VDIR      the virtual directory of the application the Setup Assistant created;
#                          the site answers under /<it>/ as well as at /  default LanroRex
#   LanroRexDataFolder     passed on to the site: the folder of the database files the OLE DB
#                          stand-in opens (else /Common Files/LanroRex/CEG3/Data)
set -e

HOST_DIR=$(cd "$(dirname "$0")" && pwd)
SITE_DIR=$(cd "$HOST_DIR/../src" && pwd)
PORT=${LANROREX_WEB_PORT:-8080}
FCGI_PORT=${LANROREX_FCGI_PORT:-9000}
WEB_USER=${LANROREX_WEB_USER:-admin}
WEB_PASSWORD=${LANROREX_WEB_PASSWORD:-admin}
RUN_DIR=${LANROREX_RUN_DIR:-/tmp/lanrorex-web}
VDIR=${LANROREX_WEB_VDIR:-LanroRex}

if [ ! -f "$SITE_DIR/bin/LanroRexWebApp.dll" ]; then
    echo "start.sh: $SITE_DIR/bin/LanroRexWebApp.dll is missing; build the solution first." >&2
    exit 1
fi
if [ -f "$RUN_DIR/nginx.pid" ] || [ -f "$RUN_DIR/fastcgi.pid" ]; then
    echo "start.sh: already started (pid files in $RUN_DIR); run stop.sh first." >&2
    exit 1
fi
mkdir -p "$RUN_DIR"

# The password file: one user, an apr1 hash.
printf '%s:%s\n' "$WEB_USER" "$(openssl passwd -apr1 "$WEB_PASSWORD")" > "$RUN_DIR/htpasswd"
chmod 600 "$RUN_DIR/htpasswd"

sed -e "s|@PORT@|$PORT|g" -e "s|@FCGI_PORT@|$FCGI_PORT|g" \
    -e "s|@SITE_DIR@|$SITE_DIR|g" -e "s|@RUN_DIR@|$RUN_DIR|g" -e "s|@VDIR@|$VDIR|g" \
    "$HOST_DIR/nginx.conf" > "$RUN_DIR/nginx.conf"

# The code builds paths with backslashes and mixed case.
export MONO_IOMAP=all
nohup fastcgi-mono-server4 /applications=/:"$SITE_DIR" /socket=tcp:127.0.0.1:"$FCGI_PORT" \
    /loglevels=Standard /logfile="$RUN_DIR/fastcgi.log" \
    > "$RUN_DIR/fastcgi.out" 2>&1 &
echo $! > "$RUN_DIR/fastcgi.pid"

# Workers run as the user who starts the site, so they can read the password file.
nginx -p "$RUN_DIR" -e "$RUN_DIR/nginx-error.log" -c "$RUN_DIR/nginx.conf" -g "user $(id -un);"

echo "LanroRex web site on http://127.0.0.1:$PORT/ and http://$(uname -n):$PORT/$VDIR/ (user $WEB_USER); stop with $HOST_DIR/stop.sh"
