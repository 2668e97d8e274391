#!/usr/bin/env bash
# The repository's one entry point (see README.md):
#   ./run.sh test                                   install what is missing, build every part, run all tests
#   ./run.sh pmsymreq [/partpreview CODE CATALOG PART]   the symbol change request form
#   ./run.sh broker LOG INPUT PRESERVED [INPREFIX OUTPREFIX ENDPOINT]
#   ./run.sh sif-example [INI SIF]                  CreateSifDatabase on the example's or your files
set -euo pipefail
START=$(pwd)
cd "$(dirname "$0")"
ROOT=$(pwd)
export MONO_IOMAP=all DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
XUNIT=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
PMSYMREQ=001_pmsymreq/src/bin/Release/net48/pmsymreq.exe
BROKER=002_HMDynamicPriceBroker/src/bin/Release/net48/HMDynamicPriceBroker.exe
SIF_EXAMPLE=003_SifDataBase/example/bin/Release/net48/SifExample.exe
TESTS="001_pmsymreq/tests/bin/Release/net48/pmsymreq.Tests.dll
       002_HMDynamicPriceBroker/tests/bin/Release/net48/HMDynamicPriceBroker.Tests.dll
       003_SifDataBase/tests/bin/Release/net48/SifDataBase.Tests.dll"

# Processes started here (stand-ins, Xvfb) end with the command, and its scratch folder goes.
STARTED=""
SCRATCH=$(mktemp -d)
trap 'for pid in $STARTED; do kill $pid 2>/dev/null || true; done; rm -rf "$SCRATCH"' EXIT

install() {
  if ! command -v mono >/dev/null || ! command -v Xvfb >/dev/null || ! command -v gcc >/dev/null \
     || ! command -v openssl >/dev/null || ! command -v cert-sync >/dev/null; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete xvfb gcc openssl ca-certificates >/dev/null
  fi
}

# Builds the projects given (each builds what it references).
build() {
  install
  for project in "$@"; do
    dotnet build -c Release -v q -nologo "$project" > "$SCRATCH/build.out" 2>&1 || { cat "$SCRATCH/build.out"; echo "build failed: $project"; exit 1; }
  done
}

free_port() { python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1",0)); print(s.getsockname()[1])'; }

# Uses the DISPLAY there is, or starts an Xvfb (forms and message boxes need one).
need_display() {
  if [ -z "${DISPLAY:-}" ]; then
    local n=57
    while [ -e /tmp/.X$n-lock ]; do n=$((n + 1)); done
    Xvfb :$n -screen 0 1024x768x24 >/dev/null 2>&1 & STARTED="$STARTED $!"
    export DISPLAY=:$n
    sleep 1
  fi
}

start_symbol_service() { STARTED="$STARTED $(stubs/symbolservice/start.sh)"; }

run_tests() {
  build 001_pmsymreq/tests/pmsymreq.Tests.vbproj 002_HMDynamicPriceBroker/tests/HMDynamicPriceBroker.Tests.csproj \
    003_SifDataBase/tests/SifDataBase.Tests.vbproj 003_SifDataBase/example/SifExample.vbproj
  need_display
  export SYMBOL_RECORD=$SCRATCH/symbol-requests.txt
  start_symbol_service
  local passed=0 failed=0 status=0 dll line home hide
  for dll in $TESTS; do
    # A home of its own keeps the tests' registry entries (Mono keeps them under ~/.mono) and temp files apart.
    home=$(mktemp -d -p "$SCRATCH")
    # SifDataBase reports its errors in message boxes: run without a display, one fails its test
    # at once instead of waiting unseen.
    case $dll in 003_*) hide="-u DISPLAY" ;; *) hide="" ;; esac
    HOME=$home TMPDIR=$home env $hide mono "$XUNIT" "$dll" -noshadow > "$SCRATCH/xunit.out" 2>&1 || status=1
    cat "$SCRATCH/xunit.out"
    line=$(grep -E "Total: [0-9]+" "$SCRATCH/xunit.out" | tail -1) || status=1
    passed=$((passed + $(sed -E 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+), Skipped: ([0-9]+).*/\1-\2-\3-\4/' <<<"$line")))
    failed=$((failed + $(sed -E 's/.*Errors: ([0-9]+), Failed: ([0-9]+).*/\1+\2/' <<<"$line")))
  done
  echo "tests: $passed passed, $failed failed"
  return $status
}

# The sample PSSymbolsPointer.ini and PSSymbolsInstalled.ini go where the form looks
# (CommonApplicationData is /usr/share under Mono), unless files are there already.
run_pmsymreq() {
  build 001_pmsymreq/src/pmsymreq.vbproj
  mkdir -p /usr/share/LanleVel
  cp -n 001_pmsymreq/sample/PSSymbolsPointer.ini 001_pmsymreq/sample/PSSymbolsInstalled.ini /usr/share/LanleVel/
  start_symbol_service
  need_display
  mono "$PMSYMREQ" "$@"
}

run_broker() {
  [ $# -ge 3 ] || { echo "usage: ./run.sh broker LOG INPUT PRESERVED [INPREFIX OUTPREFIX ENDPOINT]"; exit 2; }
  build 002_HMDynamicPriceBroker/src/HMDynamicPriceBroker.csproj
  cd "$START"
  local port; port=$(free_port)
  python3 "$ROOT/stubs/pricing/pricing_server.py" --port "$port" & STARTED="$STARTED $!"
  sleep 1
  # The broker joins its folders and file names without a separator, so each folder ends with one.
  mono "$ROOT/$BROKER" "$1" "${2%/}/" "${3%/}/" "${4:-HM_DYN_PRICE_FETCH_INPUT}" "${5:-HM_DYN_PRICE_FETCH_OUTPUT}" \
    "${6:-http://127.0.0.1:$port/price}"
}

# Relative paths are taken from the folder the command was started in.
run_sif_example() {
  build 003_SifDataBase/example/SifExample.vbproj
  local ini=${1:-} sif=${2:-}
  if [ -z "$ini" ]; then cd 003_SifDataBase/example; ini=sample.ini; sif=sample.sif; else cd "$START"; fi
  export TEMP=${TEMP:-/tmp}
  need_display
  mono "$ROOT/$SIF_EXAMPLE" "$ini" "$sif"
}

case "${1:-}" in
  test) run_tests ;;
  pmsymreq) shift; run_pmsymreq "$@" ;;
  broker) shift; run_broker "$@" ;;
  sif-example) shift; run_sif_example "$@" ;;
  *) sed -n 2,7p "$0"; exit 2 ;;
esac
