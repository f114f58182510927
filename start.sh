#!/usr/bin/env bash
# Builds FwUpdate and starts it on this display with its stand-ins: the USB bus folder
# HID_DEVICES_DIR (by default /tmp/fwupdate-usb) and a serial device whose port is /dev/ttyUSB0 and
# whose own side is /tmp/fwupdate-device.
set -e
cd "$(dirname "$0")"
dotnet build src -nologo -v q
mkdir -p stubs/serial/bin
gcc -shared -fPIC -o stubs/serial/bin/modemlines.so stubs/serial/modemlines.c -ldl
export HID_DEVICES_DIR="${HID_DEVICES_DIR:-/tmp/fwupdate-usb}"
mkdir -p "$HID_DEVICES_DIR"
socat pty,link=/dev/ttyUSB0,raw,echo=0 pty,link=/tmp/fwupdate-device,raw,echo=0 &
trap 'kill $!' EXIT
MONO_IOMAP=all LD_PRELOAD="$PWD/stubs/serial/bin/modemlines.so" mono src/bin/Debug/net48/FwUpdate.exe
