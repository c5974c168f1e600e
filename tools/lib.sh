# Shared by tools/start, tools/stop and tools/test: installs what the program needs and runs its
# services on this machine: a private MariaDB on 127.0.0.1:3307, the directory (slapd) on
# 127.0.0.1:3389 and Mono's FastCGI server behind nginx on http://127.0.0.1:8080/. Everything
# they write goes under run/.
set -euo pipefail
ROOT=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
RUN=$ROOT/run
SRC=$ROOT/src
PACKAGES="mono-complete mono-fastcgi-server4 nginx mariadb-server mariadb-client slapd"
export MONO_IOMAP=all
export MONO_EVENTLOG_TYPE=local:$RUN/eventlog

install_packages() {
    local missing=""
    for p in $PACKAGES; do
        dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"
    done
    if [ -n "$missing" ]; then
        apt-get update
        DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends $missing
    fi
}

build() {
    dotnet build "$SRC/WELNONO.vbproj" -nologo -v q
}

sql() {
    mariadb --no-defaults -uroot --socket="$RUN/mysqld.sock" "$@"
}

# Starts MariaDB; a new data folder gets the database from db/, and the procedures are reloaded on
# every start.
start_db() {
    mkdir -p "$RUN/log"
    local fresh=""
    if [ ! -d "$RUN/db" ]; then
        mariadb-install-db --no-defaults --datadir="$RUN/db" --user=root >"$RUN/log/mariadb-install.log" 2>&1
        fresh=1
    fi
    if ! sql -e "SELECT 1" >/dev/null 2>&1; then
        mariadbd --no-defaults --datadir="$RUN/db" --user=root --bind-address=127.0.0.1 --port=3307 \
            --socket="$RUN/mysqld.sock" --pid-file="$RUN/mysqld.pid" --lower-case-table-names=1 \
            --skip-log-bin --log-error="$RUN/log/mariadb.log" &
        for _ in $(seq 60); do sql -e "SELECT 1" >/dev/null 2>&1 && break; sleep 1; done
    fi
    if [ -n "$fresh" ]; then
        sql -e "CREATE DATABASE welnono; CREATE USER 'user'@'127.0.0.1' IDENTIFIED BY 'welnono';
                GRANT ALL ON welnono.* TO 'user'@'127.0.0.1';"
        sql welnono < "$ROOT/db/schema.sql"
        sql welnono < "$ROOT/db/seed.sql"
    fi
    sql welnono < "$ROOT/db/procedures.sql"
    # The image folder of the database names the web root's ImgUpload folder on this machine.
    sql welnono -e "UPDATE CUS_tImgConfig SET ImgUpPath = '$SRC/ImgUpload'"
}

# Starts the directory; a new data folder gets the entries of db/directory.ldif.
start_ldap() {
    mkdir -p "$RUN/log"
    sed -e "s#@RUN@#$RUN#g" -e "s#@ROOT@#$ROOT#g" "$ROOT/conf/slapd.conf" > "$RUN/slapd.conf"
    if [ ! -d "$RUN/ldap" ]; then
        mkdir -p "$RUN/ldap"
        slapadd -f "$RUN/slapd.conf" -l "$ROOT/db/directory.ldif" >"$RUN/log/slapadd.log" 2>&1
    fi
    [ -f "$RUN/slapd.pid" ] && kill -0 "$(cat "$RUN/slapd.pid")" 2>/dev/null && return 0
    slapd -f "$RUN/slapd.conf" -h "ldap://127.0.0.1:3389/"
    for _ in $(seq 30); do [ -f "$RUN/slapd.pid" ] && break; sleep 1; done
}

stop_ldap() {
    [ -f "$RUN/slapd.pid" ] && kill "$(cat "$RUN/slapd.pid")" 2>/dev/null || true
    for _ in $(seq 30); do [ -f "$RUN/slapd.pid" ] || break; sleep 1; done
}

start_web() {
    mkdir -p "$RUN/log" "$RUN/nginx" "$RUN/eventlog"
    stop_web
    (cd "$SRC" && exec fastcgi-mono-server4 /applications=/:"$SRC" /socket=tcp:127.0.0.1:9081) \
        >"$RUN/log/fastcgi.log" 2>&1 &
    echo $! > "$RUN/fastcgi.pid"
    sed -e "s#@RUN@#$RUN#g" -e "s#@SRC@#$SRC#g" "$ROOT/conf/nginx.conf" > "$RUN/nginx.conf"
    nginx -c "$RUN/nginx.conf"
    # The first request compiles the pages; wait until the login page answers.
    for _ in $(seq 120); do
        curl -sf -o /dev/null "http://127.0.0.1:8080/UI_login.aspx" && return 0
        sleep 1
    done
    echo "The web host did not answer; see $RUN/log." >&2
    return 1
}

stop_web() {
    local pids=""
    [ -f "$RUN/nginx.pid" ] && pids="$(cat "$RUN/nginx.pid")"
    [ -f "$RUN/fastcgi.pid" ] && pids="$pids $(cat "$RUN/fastcgi.pid")"
    for pid in $pids; do kill "$pid" 2>/dev/null || true; done
    for pid in $pids; do
        for _ in $(seq 30); do kill -0 "$pid" 2>/dev/null || break; sleep 1; done
    done
    rm -f "$RUN/nginx.pid" "$RUN/fastcgi.pid"
}

stop_db() {
    [ -f "$RUN/mysqld.pid" ] && kill "$(cat "$RUN/mysqld.pid")" 2>/dev/null || true
    for _ in $(seq 30); do [ -f "$RUN/mysqld.pid" ] || break; sleep 1; done
}
