#!/usr/bin/env bash
# The repository's one entry point (see README.md):
#   ./run.sh test                                   install what is missing, build every part, run all tests
#   ./run.sh broker LOG INPUT PRESERVED [INPREFIX OUTPREFIX ENDPOINT]
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$(pwd)
export MONO_IOMAP=all DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
XUNIT=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
BROKER=002_HMDynamicPriceBroker/src/bin/Release/net48/HMDynamicPriceBroker.exe

install() {
  if ! command -v mono >/dev/null || ! command -v Xvfb >/dev/null || ! command -v gcc >/dev/null; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete xvfb gcc >/dev/null
  fi
}

build() {
  install
  for project in 002_HMDynamicPriceBroker/tests/HMDynamicPriceBroker.Tests.csproj; do
    dotnet build -c Release -v q -nologo "$project" > /tmp/build.out 2>&1 || { cat /tmp/build.out; echo "build failed: $project"; exit 1; }
  done
}

free_port() { python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1",0)); print(s.getsockname()[1])'; }

run_tests() {
  build
  local passed=0 failed=0 status=0 dll line
  for dll in 002_HMDynamicPriceBroker/tests/bin/Release/net48/HMDynamicPriceBroker.Tests.dll; do
    mono "$XUNIT" "$dll" -noshadow > /tmp/xunit.out 2>&1 || status=1
    cat /tmp/xunit.out
    line=$(grep -E "Total: [0-9]+" /tmp/xunit.out | tail -1) || status=1
    passed=$((passed + $(sed -E 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+), Skipped: ([0-9]+).*/\1-\2-\3-\4/' <<<"$line")))
    failed=$((failed + $(sed -E 's/.*Errors: ([0-9]+), Failed: ([0-9]+).*/\1+\2/' <<<"$line")))
  done
  echo "tests: $passed passed, $failed failed"
  return $status
}

run_broker() {
  [ $# -ge 3 ] || { echo "usage: ./run.sh broker LOG INPUT PRESERVED [INPREFIX OUTPREFIX ENDPOINT]"; exit 2; }
  [ -f "$BROKER" ] || build
  local port; port=$(free_port)
  python3 stubs/pricing/pricing_server.py --port "$port" & STUB=$!
  trap 'kill $STUB 2>/dev/null || true' EXIT
  sleep 1
  # The broker joins its folders and file names without a separator, so each folder ends with one.
  mono "$BROKER" "$1" "${2%/}/" "${3%/}/" "${4:-HM_DYN_PRICE_FETCH_INPUT}" "${5:-HM_DYN_PRICE_FETCH_OUTPUT}" \
    "${6:-http://127.0.0.1:$port/price}"
}

case "${1:-}" in
  test) run_tests ;;
  broker) shift; run_broker "$@" ;;
  *) sed -n 2,5p "$0"; exit 2 ;;
esac
