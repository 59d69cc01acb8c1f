#!/usr/bin/env bash
# The rig that sets up the stand-ins in stubs/ and runs the program or its tests on this machine.
#   bash stubs/rig.sh         starts src/bin/gw100.exe on the current DISPLAY (builds it when missing)
#   bash stubs/rig.sh test    builds src/ and tests/, then runs the tests under Xvfb
# Safe to run again: the licence server stand-in is started once and left running in the background.
set -eu
root=$(cd "$(dirname "$0")/.." && pwd)
stubs=$root/stubs
run=$stubs/run
host=$(sed -n 's|.*Const http_root As String = "https://\([^/]*\)/.*|\1|p' "$root/src/fnct_app.vb")
app_name=$(sed -n 's/.*Const app_name As String = "\(.*\)"/\1/p' "$root/src/fnct_app.vb")
export MONO_IOMAP=all

setup() {  # $1: the folder that holds gw100.exe
  # Windows registry: the Release value of .NET Framework 4.8, which the build targets, in Mono's registry
  local reg="/etc/mono/registry/LocalMachine/software/microsoft/net framework setup/ndp/v4/full"
  mkdir -p "$reg"
  printf '<values>\n<value name="Release"\ntype="int">528040</value>\n</values>\n' > "$reg/values.xml"
  # the main program, the updater and shell32's ShellExecuteA, beside the exe
  install -m 755 "$stubs/main_program.sh" "$1/$app_name.exe"
  install -m 755 "$stubs/gw_update.sh" "$1/gw_update"
  gcc -shared -fPIC -o "$1/libshell32.so" "$stubs/shell32.c"
  # the licence and support server, reached under http_root's host name
  mkdir -p "$run"
  grep -q "[[:space:]]$host\$" /etc/hosts || echo "127.0.0.1 $host" >> /etc/hosts
  if [ ! -f "$run/cert.pem" ]; then  # a subject of its own, so that Mono's store finds this one by name
    openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/O=stand-in $(date +%s%N)/CN=$host" \
      -addext "subjectAltName=DNS:$host" -keyout "$run/key.pem" -out "$run/cert.pem" 2>/dev/null
    cert-sync --quiet "$run/cert.pem"
  fi
  if ! { [ -f "$run/server.pid" ] && kill -0 "$(cat "$run/server.pid")" 2>/dev/null; }; then
    pkill -f "python3 .*/stubs/server.py" && sleep 1  # another checkout's server holds the port
    nohup python3 "$stubs/server.py" "$run/cert.pem" "$run/key.pem" "$run/store" "$run/server.log" \
      >> "$run/server.err" 2>&1 &
    echo $! > "$run/server.pid"
    sleep 1
  fi
}

case "${1:-start}" in
  start)
    [ -f "$root/src/bin/gw100.exe" ] || dotnet build "$root/src" -v q -nologo
    setup "$root/src/bin"
    cd "$root/src/bin" && exec mono gw100.exe ;;
  test)
    dotnet build "$root/tests" -v q -nologo
    setup "$root/tests/bin"
    runner=$(find "$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console" \
      -path '*/net472/xunit.console.exe' | sort | tail -n 1)
    cd "$root/tests/bin"
    rc=0
    xvfb-run -a mono "$runner" gwstartup.Tests.dll -noshadow -parallel none > "$run/tests.log" 2>&1 || rc=$?
    cat "$run/tests.log"
    awk '$2 == "Total:" { gsub(",", ""); print "tests: " $3 - $5 - $7 - $9 " passed, " $5 + $7 " failed" }' "$run/tests.log"
    exit $rc ;;
  *) echo "usage: bash stubs/rig.sh [start|test]" >&2; exit 2 ;;
esac
