#!/usr/bin/env bash
# Starts SenseConfig on the phone stand-in. No argument opens the window; a menu name applies
# that menu without it. It runs on an Xvfb screen of the phone's size (240x320), or on the
# display named by SENSECONFIG_DISPLAY (its short side must be under 480 pixels). The Xvfb
# screen gets matchbox-window-manager: dialogs are filled when activated, which needs one.
# The device folder is device/ here, or SENSECONFIG_DEVICE; it is made when it is missing.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build src -nologo -v q
device=${SENSECONFIG_DEVICE:-$PWD/device}
[ -d "$device" ] || bash stubs/setup-device.sh "$device"
export MONO_IOMAP=all MONO_REGISTRY_PATH="$device/registry"
if [ -n "${SENSECONFIG_DISPLAY:-}" ]; then
  DISPLAY=$SENSECONFIG_DISPLAY exec mono src/bin/Debug/net48/SenseConfig.exe "$@"
fi
exec xvfb-run -a -s "-screen 0 240x320x24" \
  sh -c 'matchbox-window-manager & exec mono src/bin/Debug/net48/SenseConfig.exe "$@"' sh "$@"
