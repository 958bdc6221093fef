#!/usr/bin/env bash
# Starts GarmeNex on this machine with its stand-ins: builds the program and the stand-ins into
# .run/build, starts PostgreSQL (stubs/pg.sh), stubs/ReaderSim and stubs/NewtonService, puts
# stubs/GarmeNex.exe.config and the SQL Server stand-in beside GarmeNex.exe, and runs the program
# with Mono in the run folder .run/data (photos, backup, handheld) on $DISPLAY, or under Xvfb
# when there is none. When the program closes, everything started here is ended again.
# Logs of the stand-ins go to .run/logs.
set -euo pipefail
cd "$(dirname "$0")"
REPO="$(pwd)"
RUN="$REPO/.run"
OUT="$RUN/build/bin"
NEWTON_PORT=8731
mkdir -p "$RUN/logs" "$RUN/data/photos" "$RUN/data/backup" "$RUN/data/handheld"
# The handheld database that Sync Handheld Database pushes (the program expects it to exist).
[ -f "$RUN/data/handheld.sdf" ] || sqlite3 "$RUN/data/handheld.sdf" < 001_GarmeNex/db/handheld.sql

build() {
    echo "Building $1"
    dotnet build "$1" --artifacts-path "$RUN/build" -nologo -v q >"$RUN/logs/build.log" 2>&1 \
        || { grep -E 'error' "$RUN/logs/build.log" | sort -u >&2; exit 1; }
}
build 001_GarmeNex/src/GarmeNex.vbproj
build stubs/SqlServerStandIn/SqlServerStandIn.vbproj
build stubs/NewtonService/NewtonService.vbproj
if [ -f stubs/ReaderSim/ReaderSim.vbproj ]; then build stubs/ReaderSim/ReaderSim.vbproj; fi

PIDS=()
PG_STARTED=0
cleanup() {
    for pid in "${PIDS[@]}"; do kill "$pid" 2>/dev/null || true; done
    for pid in "${PIDS[@]}"; do wait "$pid" 2>/dev/null || true; done
    if [ "$PG_STARTED" = 1 ]; then "$REPO/stubs/pg.sh" stop; fi
}
trap cleanup EXIT

if ! stubs/pg.sh status; then PG_STARTED=1; fi
stubs/pg.sh start

# The stand-ins run until their standard input closes: a FIFO opened read-write never closes.
FIFO="$RUN/stdin.fifo"
[ -p "$FIFO" ] || mkfifo "$FIFO"

if [ -f "$OUT/ReaderSim/debug/ReaderSim.exe" ]; then
    # The reader family the program's ReaderType setting names (S002 or L400), on its default port.
    PROTO="$(sed -n '/"ReaderType"/{n;s/.*<value>\(.*\)<\/value>.*/\1/p}' stubs/GarmeNex.exe.config | tr 'A-Z' 'a-z')"
    SIM=(mono "$OUT/ReaderSim/debug/ReaderSim.exe" --proto "${PROTO:-s002}")
    if [ -f stubs/ReaderSim/tags.txt ]; then SIM+=(--tags stubs/ReaderSim/tags.txt); fi
    "${SIM[@]}" 0<>"$FIFO" >"$RUN/logs/readersim.log" 2>&1 &
    PIDS+=($!)
else
    echo "stubs/ReaderSim is not there yet: starting without a reader (the program shows its reader error)."
fi
mono "$OUT/NewtonService/debug/NewtonService.exe" "$NEWTON_PORT" stubs/NewtonService/view.txt 0<>"$FIFO" >"$RUN/logs/newton.log" 2>&1 &
PIDS+=($!)

APP="$OUT/GarmeNex/debug"
cp stubs/GarmeNex.exe.config "$APP/GarmeNex.exe.config"
cp -n "$OUT/SqlServerStandIn/debug/"*.dll "$APP/"
cp "$OUT/SqlServerStandIn/debug/SqlServerStandIn.dll" "$APP/"

# The program keeps its user-scoped settings in the user's user.config, in a home of the run's own:
# $XDG_DATA_HOME/<company>/<exe>_Url_<SHA-1 of the exe's file URL>/. Where none is saved yet, the
# userSettings of stubs/GarmeNex.exe.config are written there.
export XDG_DATA_HOME="$RUN/home"
USERCFG="$XDG_DATA_HOME/GarmeNex/GarmeNex.exe_Url_$(printf '%s' "file://$APP/GarmeNex.exe" | sha1sum | cut -c1-40)"
mkdir -p "$USERCFG"
[ -f "$USERCFG/user.config" ] || {
    echo '<?xml version="1.0" encoding="utf-8"?>'
    echo '<configuration>'
    sed -n '/<userSettings>/,/<\/userSettings>/p' stubs/GarmeNex.exe.config
    echo '</configuration>'
} >"$USERCFG/user.config"

# With no sound card Mono's system sounds never finish playing and each one keeps a thread busy:
# ALSA plays them into its null device.
export XDG_CONFIG_HOME="$RUN/home/config"
mkdir -p "$XDG_CONFIG_HOME/alsa"
echo 'pcm.!default { type null }' >"$XDG_CONFIG_HOME/alsa/asoundrc"

export GARMENEX_HANDHELD_DIR="$RUN/data/handheld"
export MONO_IOMAP=all
cd "$RUN/data"
# The program writes dates in its culture's order and the database reads month/day/year, so the
# program runs in en-US, as SQL Server's us_english login reads them.
PROGRAM=(env LC_ALL=en_US.UTF-8 mono "$APP/GarmeNex.exe")
if [ -n "${DISPLAY:-}" ]; then
    "${PROGRAM[@]}"
else
    xvfb-run -a "${PROGRAM[@]}"
fi
