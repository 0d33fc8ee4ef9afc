#!/usr/bin/env bash
# Runs a command against a private, throwaway MariaDB server loaded with db/schema.sql.
# usage: bash db/run.sh [--sample] COMMAND [ARGS...]
#   --sample         also load example/sample-data.sql
#   POS_DB_PORT      first port to try (default 3407; the next free one is used if taken)
#   POS_DB_PASSWORD  password of the user pos (default pos-test)
# Exports POS_CONNECTION_STRING and POS_SCHEMA_FILE for the command, stops the server and
# removes its files afterwards, and exits with the command's exit code.
set -euo pipefail

HERE="$(cd "$(dirname "$0")" && pwd)"
SAMPLE=0
if [ "${1:-}" = "--sample" ]; then SAMPLE=1; shift; fi
if [ $# -eq 0 ]; then echo "usage: bash db/run.sh [--sample] COMMAND [ARGS...]" >&2; exit 2; fi

PASSWORD="${POS_DB_PASSWORD:-pos-test}"
TMP="$(mktemp -d)"
SOCK="$TMP/mysql.sock"
PID=""

cleanup() {
    local rc=$?
    trap - EXIT INT TERM
    if [ -n "$PID" ] && kill -0 "$PID" 2>/dev/null; then
        mysqladmin --no-defaults --socket="$SOCK" -uroot shutdown >/dev/null 2>&1 || kill "$PID" 2>/dev/null || true
        for _ in $(seq 1 100); do kill -0 "$PID" 2>/dev/null || break; sleep 0.1; done
        kill -9 "$PID" 2>/dev/null || true
        wait "$PID" 2>/dev/null || true
    fi
    rm -rf "$TMP"
    exit "$rc"
}
trap cleanup EXIT
trap 'exit 130' INT
trap 'exit 143' TERM

port_in_use() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }

mysql_install_db --no-defaults --user=root --datadir="$TMP/data" --skip-test-db >"$TMP/install.log" 2>&1 \
    || { cat "$TMP/install.log" >&2; exit 1; }

# Start on the first free port; retry on the next one if another server grabs it first.
PORT="${POS_DB_PORT:-3407}"
for _ in $(seq 1 20); do
    while port_in_use "$PORT"; do PORT=$((PORT + 1)); done
    : >"$TMP/err.log"
    mysqld --no-defaults --user=root --datadir="$TMP/data" --socket="$SOCK" --port="$PORT" \
        --bind-address=127.0.0.1 --skip-networking=0 --pid-file="$TMP/mysqld.pid" \
        --log-error="$TMP/err.log" >>"$TMP/err.log" 2>&1 &
    PID=$!
    for _ in $(seq 1 300); do   # up to 30 s
        mysqladmin --no-defaults --socket="$SOCK" -uroot ping >/dev/null 2>&1 && break 2
        kill -0 "$PID" 2>/dev/null || break
        sleep 0.1
    done
    kill -0 "$PID" 2>/dev/null && break   # running but not answering: give up below
    wait "$PID" 2>/dev/null || true; PID=""
    grep -qi "address already in use" "$TMP/err.log" || break
    PORT=$((PORT + 1))
done
if ! mysqladmin --no-defaults --socket="$SOCK" -uroot ping >/dev/null 2>&1; then
    echo "run.sh: MariaDB did not start; error log:" >&2; cat "$TMP/err.log" >&2; exit 1
fi

SQL=(mysql --no-defaults --socket="$SOCK" -uroot)
"${SQL[@]}" -e "
    CREATE USER 'pos'@'127.0.0.1' IDENTIFIED BY '$PASSWORD';
    CREATE USER 'pos'@'localhost' IDENTIFIED BY '$PASSWORD';
    GRANT ALL PRIVILEGES ON *.* TO 'pos'@'127.0.0.1' WITH GRANT OPTION;
    GRANT ALL PRIVILEGES ON *.* TO 'pos'@'localhost' WITH GRANT OPTION;
    CREATE DATABASE pos;"
"${SQL[@]}" pos <"$HERE/schema.sql"
if [ "$SAMPLE" = 1 ]; then "${SQL[@]}" pos <"$HERE/../example/sample-data.sql"; fi

export POS_SCHEMA_FILE="$HERE/schema.sql"
export POS_CONNECTION_STRING="Server=127.0.0.1;Port=$PORT;Database=pos;Uid=pos;Pwd=$PASSWORD;SslMode=Disabled;AllowUserVariables=True;AllowPublicKeyRetrieval=True"

RC=0
"$@" || RC=$?
exit "$RC"
