#!/usr/bin/env bash
# Builds, tests and starts the program under Debian's mono.
#   ./run.sh test    build the solution and run all tests
#   ./run.sh start [file]   build and start the program under Xvfb (or on $DISPLAY when one is set)
#   ./run.sh addin [step ...]   build and load the Excel add-in (035) in the Excel stand-in's host
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
export no_proxy="127.0.0.1,localhost${no_proxy:+,$no_proxy}" NO_PROXY="127.0.0.1,localhost${NO_PROXY:+,$NO_PROXY}"

need() { command -v "$1" >/dev/null 2>&1; }
# xdg-open: mono hands web addresses and files the program opens (Process.Start) to the desktop through it
if ! need mono || ! need xvfb-run || ! need xdg-open; then
  SUDO=""; [ "$(id -u)" = 0 ] || SUDO=sudo
  $SUDO apt-get update
  DEBIAN_FRONTEND=noninteractive $SUDO apt-get install -y mono-complete xvfb xdg-utils
fi
[ -e /usr/lib/x86_64-linux-gnu/libsqlite3.so.0 ] || [ -e /usr/lib/aarch64-linux-gnu/libsqlite3.so.0 ] || ls /usr/lib/*/libsqlite3.so.0 >/dev/null 2>&1 || {
  SUDO=""; [ "$(id -u)" = 0 ] || SUDO=sudo
  DEBIAN_FRONTEND=noninteractive $SUDO apt-get install -y libsqlite3-0
}

# The backstage print page lists the installed printers (CUPS): a PDF printer "PDF" when none is there
if [ ! -x /usr/sbin/cupsd ] || [ ! -e /usr/lib/cups/backend/cups-pdf ]; then
  SUDO=""; [ "$(id -u)" = 0 ] || SUDO=sudo
  $SUDO apt-get update
  DEBIAN_FRONTEND=noninteractive $SUDO apt-get install -y cups printer-driver-cups-pdf
fi
if ! lpstat -r 2>/dev/null | grep -q "is running"; then
  SUDO=""; [ "$(id -u)" = 0 ] || SUDO=sudo
  $SUDO /usr/sbin/cupsd
  for _ in $(seq 50); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.2; done
fi
if [ -z "$(lpstat -e 2>/dev/null)" ]; then
  SUDO=""; [ "$(id -u)" = 0 ] || SUDO=sudo
  $SUDO lpadmin -p PDF -E -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd
  $SUDO lpadmin -d PDF
fi

build() { dotnet build Estimating.sln -nologo -v:q -clp:NoSummary; }

case "${1:-}" in
  test)
    build
    RUNNER="$(find "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472" -name xunit.console.exe | head -1)"
    # Microsoft.Build (macros with a project file) looks for an msbuild executable under mono
    MSBUILD_EXE_PATH=/usr/lib/mono/4.5/xbuild.exe xvfb-run -a mono "$RUNNER" tests/bin/Debug/Tests.dll -parallel none -noshadow
    ;;
  start)
    build
    shift
    EXE=037_QuickDevis/src/bin/Debug/QuickDevis.exe
    export MSBUILD_EXE_PATH=/usr/lib/mono/4.5/xbuild.exe
    if [ -n "${DISPLAY:-}" ]; then
      exec mono "$EXE" "$@"
    else
      exec xvfb-run -a -s "-screen 0 1600x1000x24" mono "$EXE" "$@"
    fi
    ;;
  addin)
    build
    shift
    exec xvfb-run -a mono stubs/Office/Host/bin/Debug/ExcelHost.exe 035_ZenreNex/src/bin/Debug/ZenreNex.dll "$@"
    ;;
  *)
    echo "usage: $0 test|start|addin" >&2; exit 2 ;;
esac
