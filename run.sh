#!/usr/bin/env bash
# Starts one program of the suite under Mono with what it needs from stubs/:
#   ./run.sh 001 | 003 | 004 [program arguments]
# It builds first if needed, starts the stand-in server on port 8089 unless something listens there,
# puts stubs/bin (browser stand-in) on PATH, sets the fonts (stubs/fonts.conf), and runs on Xvfb when
# there is no display.
set -u
cd "$(dirname "$0")"
root=$PWD
part=${1:?usage: ./run.sh 001|003|004 [arguments]}; shift
[ -f stubs/Server/bin/Release/StubServer.exe ] || dotnet build Suite.proj -nologo -v q || exit 1
export MONO_IOMAP=all http_proxy=http://127.0.0.1:8089/ no_proxy= PATH="$root/stubs/bin:$PATH"
export FONTCONFIG_FILE="$root/stubs/fonts.conf"   # the device's font for Mono's default family
export STUB_LOG_DIR=${STUB_LOG_DIR:-/tmp/stubs-log} STUB_DEVICE_DIR=${STUB_DEVICE_DIR:-/tmp/stubs-device}
mkdir -p "$STUB_LOG_DIR" "$STUB_DEVICE_DIR"
if ! (exec 3<>/dev/tcp/127.0.0.1/8089) 2>/dev/null; then
  mono stubs/Server/bin/Release/StubServer.exe 8089 >> "$STUB_LOG_DIR/server.log" 2>&1 &
  server=$!
  trap 'kill $server' EXIT
  sleep 1
fi
case $part in
  001) cd 001_ppc6800hacks/src/bin/Release && exe=ppc6800hacks.exe ;;
  003) cp -n stubs/Devices/data/* "$STUB_DEVICE_DIR"/   # the device's GPS, WiFi, cells and Bluetooth
       cd 003_Velmetor/src/bin/Release && exe=Velmetor.exe ;;
  004) mkdir -p /Windows "/Storage Card" && cp stubs/setHSDPA/bin/Release/setHSDPA.exe /Windows/
       mono stubs/DeviceRegistry/bin/Release/DeviceRegistry.exe   # the device's registry keys
       cd 004_WMRomCustomizer/src/bin/Release && exe=HTCustom.exe ;;
  *) echo "usage: ./run.sh 001|003|004 [arguments]"; exit 2 ;;
esac
if [ -n "${DISPLAY:-}" ]; then
  mono "$exe" "$@"
else
  # A device-sized screen whose window manager shows one full-screen window at a time, as the
  # device does (forms are brought to the front and activated), each under a title bar whose close
  # button closes it, as the device's title bar ok does (a dialog with no control of its own to close it).
  xvfb-run -a -s "-screen 0 480x640x24" sh -c \
    'command -v matchbox-window-manager >/dev/null && matchbox-window-manager -use_titlebar yes & exec mono "$@"' sh "$exe" "$@"
fi
