# Source this file, then:
#   start_services DATAFILE   install what is missing, start MariaDB, load db/schema.sql + DATAFILE
#                             into database `inventory`, build, start mono + nginx on 127.0.0.1:8080
#   stop_services             stop what start_services started
# Overridable: SITE_DIR (site root, default <repo>/src), RUN_DIR (pids/logs, default <repo>/run),
#   SITE_PROJECTS (projects to build, default <repo>/src/App.vbproj), WAIT_SECS (default 60).
# The functions do not use set -e (they are sourced); they print an error and return 1 on failure.

_SVC_ROOT=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)

_svc_vars() {
    SITE_DIR=${SITE_DIR:-$_SVC_ROOT/src}
    SITE_DIR=$(cd "$SITE_DIR" && pwd) || return 1
    RUN_DIR=${RUN_DIR:-$_SVC_ROOT/run}
    mkdir -p "$RUN_DIR/tmp" && RUN_DIR=$(cd "$RUN_DIR" && pwd)
}

_svc_fail() { echo "services: ERROR: $*" >&2; return 1; }

_svc_install() {
    local missing=() p
    for p in mono-complete mono-fastcgi-server4 nginx-light mariadb-server curl; do
        dpkg -s "$p" >/dev/null 2>&1 || missing+=("$p")
    done
    command -v fastcgi-mono-server4 >/dev/null || missing+=(mono-fastcgi-server4)
    command -v mysqld_safe >/dev/null || missing+=(mariadb-server)
    [ ${#missing[@]} -eq 0 ] && return 0
    echo "services: installing ${missing[*]}"
    # Keep the packages' init scripts from starting nginx (on 0.0.0.0:80) or mariadb themselves.
    local own_policy=
    if [ ! -e /usr/sbin/policy-rc.d ]; then
        printf '#!/bin/sh\nexit 101\n' > /usr/sbin/policy-rc.d && chmod +x /usr/sbin/policy-rc.d && own_policy=1
    fi
    local rc=0
    export DEBIAN_FRONTEND=noninteractive
    { apt-get update -q && apt-get install -y -q "${missing[@]}"; } || rc=1
    [ -n "$own_policy" ] && rm -f /usr/sbin/policy-rc.d
    [ $rc -eq 0 ] || _svc_fail "apt-get install ${missing[*]} failed"
}

_svc_mysql() {
    if mysqladmin --silent ping >/dev/null 2>&1; then
        echo "services: MariaDB already running"
        return 0
    fi
    mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
    if [ ! -d /var/lib/mysql/mysql ]; then
        mariadb-install-db --user=mysql --datadir=/var/lib/mysql >"$RUN_DIR/mysql-install.log" 2>&1 \
            || { tail -20 "$RUN_DIR/mysql-install.log" >&2; _svc_fail "mariadb-install-db failed"; return 1; }
    fi
    echo "services: starting MariaDB"
    mysqld_safe --bind-address=127.0.0.1 >"$RUN_DIR/mysqld_safe.log" 2>&1 </dev/null &
    touch "$RUN_DIR/mysqld.started"
    local i
    for i in $(seq 1 60); do
        mysqladmin --silent ping >/dev/null 2>&1 && return 0
        sleep 1
    done
    tail -20 "$RUN_DIR/mysqld_safe.log" /var/log/mysql/error.log 2>/dev/null >&2
    _svc_fail "MariaDB did not answer mysqladmin ping within 60 s"
}

_svc_load_db() {
    local datafile=$1
    mysql -uroot <<'SQL' || { _svc_fail "creating database/user failed"; return 1; }
DROP DATABASE IF EXISTS inventory;
CREATE DATABASE inventory CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
CREATE USER IF NOT EXISTS 'inventory'@'127.0.0.1' IDENTIFIED BY 'inventory';
CREATE USER IF NOT EXISTS 'inventory'@'localhost' IDENTIFIED BY 'inventory';
ALTER USER 'inventory'@'127.0.0.1' IDENTIFIED BY 'inventory';
ALTER USER 'inventory'@'localhost' IDENTIFIED BY 'inventory';
GRANT ALL PRIVILEGES ON inventory.* TO 'inventory'@'127.0.0.1';
GRANT ALL PRIVILEGES ON inventory.* TO 'inventory'@'localhost';
FLUSH PRIVILEGES;
SQL
    [ -f "$datafile" ] || { _svc_fail "data file not found: $datafile"; return 1; }
    local f
    for f in "$_SVC_ROOT/db/schema.sql" "$datafile"; do
        [ -f "$f" ] || continue
        echo "services: loading $f"
        mysql -uroot --default-character-set=utf8mb4 inventory <"$f" || { _svc_fail "loading $f failed"; return 1; }
    done
}

_svc_build() {
    local projects=${SITE_PROJECTS:-$_SVC_ROOT/src/App.vbproj} p
    [ -f "$_SVC_ROOT/stubs/SignIn/SignIn.vbproj" ] && projects="$projects $_SVC_ROOT/stubs/SignIn/SignIn.vbproj"
    export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
    for p in $projects; do
        echo "services: dotnet build $p"
        dotnet build "$p" -nologo -v:q || { _svc_fail "dotnet build $p failed"; return 1; }
    done
}

_svc_stop_web() {
    local pid
    if [ -f "$RUN_DIR/nginx.pid" ]; then
        pid=$(cat "$RUN_DIR/nginx.pid")
        kill -QUIT "$pid" 2>/dev/null && for _ in $(seq 1 50); do kill -0 "$pid" 2>/dev/null || break; sleep 0.1; done
        rm -f "$RUN_DIR/nginx.pid"
    fi
    if [ -f "$RUN_DIR/mono.pid" ]; then
        pid=$(cat "$RUN_DIR/mono.pid")
        if kill "$pid" 2>/dev/null; then
            for _ in $(seq 1 100); do kill -0 "$pid" 2>/dev/null || break; sleep 0.1; done
            kill -9 "$pid" 2>/dev/null
        fi
        rm -f "$RUN_DIR/mono.pid"
    fi
    return 0
}

start_services() {
    local datafile=${1:?usage: start_services DATAFILE}
    datafile=$(realpath "$datafile") || return 1
    _svc_vars || { _svc_fail "site dir not found: $SITE_DIR"; return 1; }
    _svc_stop_web
    _svc_install || return 1
    _svc_mysql || return 1
    _svc_load_db "$datafile" || return 1
    _svc_build || return 1
    local port
    for port in 9000 8080; do
        if (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null; then
            _svc_fail "port 127.0.0.1:$port is already in use (another run? try stop_services)"; return 1
        fi
    done

    echo "services: starting fastcgi-mono-server4 for $SITE_DIR (log $RUN_DIR/mono.log)"
    # TMPDIR/HOME: Mono's ASP.NET compiles pages into $TMPDIR/<user>-temp-aspnet-0 and keeps a registry in ~/.mono.
    ( cd "$SITE_DIR" && exec env MONO_IOMAP=all MONO_SHARED_DIR="$RUN_DIR" TMPDIR="$RUN_DIR/tmp" HOME="${HOME:-/root}" \
        fastcgi-mono-server4 /applications=/:"$SITE_DIR"/ /socket=tcp:127.0.0.1:9000 \
        >"$RUN_DIR/mono.log" 2>&1 </dev/null ) &
    echo $! >"$RUN_DIR/mono.pid"

    sed "s#@SITE_DIR@#$SITE_DIR#g" "$_SVC_ROOT/host/nginx.conf" >"$RUN_DIR/nginx.conf"
    nginx -c "$RUN_DIR/nginx.conf" -p "$RUN_DIR/" -e "$RUN_DIR/nginx-error.log" \
        || { tail -5 "$RUN_DIR/nginx-error.log" >&2; _svc_fail "nginx did not start"; return 1; }

    local deadline=$((SECONDS + ${WAIT_SECS:-60})) code
    while :; do
        if ! kill -0 "$(cat "$RUN_DIR/mono.pid")" 2>/dev/null || [ $SECONDS -ge $deadline ]; then
            echo "---- tail $RUN_DIR/mono.log ----" >&2; tail -30 "$RUN_DIR/mono.log" >&2
            _svc_stop_web
            _svc_fail "site did not answer on 127.0.0.1:8080 (last status ${code:-none})"
            return 1
        fi
        code=$(curl -s -o /dev/null -m 15 -w '%{http_code}' http://127.0.0.1:8080/) || true
        case $code in 000|502|504|"") ;; *) echo "services: site up at http://127.0.0.1:8080/ (GET / -> $code)"; return 0 ;; esac
        sleep 1
    done
}

stop_services() {
    _svc_vars || return 1
    _svc_stop_web
    if [ -f "$RUN_DIR/mysqld.started" ]; then
        echo "services: stopping MariaDB"
        mysqladmin shutdown 2>/dev/null
        rm -f "$RUN_DIR/mysqld.started"
    fi
    return 0
}
