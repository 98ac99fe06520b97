#!/usr/bin/env bash
# Stand-in for the phone: makes a device folder (default: device/ at the project root) holding
#   MobileShell/  the shell's install folder: qa_layouts.dat and the MenuLauncher.exe and
#                 MobileShell.exe stand-ins (scripts);
#   MobileSense/  the MobileSense install folder: Config/Images with sample images, Config/Menus
#                 with the menus "Spb Default" and "Sense Bar";
#   registry/     the phone's registry for Mono (MONO_REGISTRY_PATH), pointing at both folders.
# Usage: stubs/setup-device.sh [folder]; the folder must not exist yet.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
target=${1:-$here/../device}
if [ -e "$target" ]; then echo "$target exists already" >&2; exit 1; fi
mkdir -p "$target"
target=$(cd "$target" && pwd)
shell=$target/MobileShell
sense=$target/MobileSense
menus=$sense/Config/Menus
mkdir -p "$shell" "$sense/Config/Images" "$menus/Spb Default" "$menus/Sense Bar/Scripts"

# The shell's layout archive: one layout file for each panel, all from one template.
layouts=$(mktemp -d)
for file in About Alarms Agenda CallLog ContactPictureEdit ContactPictureSelect ContactChangeRingtone \
    Contact ManageFavs download EditAlarm FacebookContactSelector FacebookPictureSelect FacebookSiginIn \
    FacebookMatch FavContacts GlMails HolidaysList Mru2 Mru LockScreen2 LinkSelect list list2 Options \
    Panels3d GlCarousel LockScreen ProfileEditor SelectLayout SelectSkin SimpleList Slideshow \
    SlideshowFullscreen SpbContacts Launcher SpbMenu_List SpbMenu Parameters TaskManager TiledPanels \
    Weather WeatherCond WidgetSelect Time; do
  cat > "$layouts/$file.xml" <<EOF
<?xml version="1.0" encoding="utf-8"?>
<Layouts>
  <General>
    <LayerAlign Value="Screen" Cache="1" />
  </General>
  <Layers>
    <Layer Name="Background" Dialog="Background" />
    <Layer Name="Menu" Dialog="MenuBar2" />
  </Layers>
  <Layout Name="240x320"><General><Rect Height="320" /></General></Layout>
  <Layout Name="240x400"><General><Rect Height="400" /></General></Layout>
  <Layout Name="320x240"><General><Rect Width="320" /></General></Layout>
  <Layout Name="400x240"><General><Rect Width="400" /></General></Layout>
</Layouts>
EOF
done
(cd "$layouts" && zip -q -P b0fm18zq "$shell/qa_layouts.dat" ./*.xml)
rm -rf "$layouts"

cat > "$shell/MenuLauncher.exe" <<'EOF'
#!/bin/sh
# Stand-in for the shell's MenuLauncher.exe: starts MobileShell.exe in the background; -stop ends it.
if [ "${1:-}" = "-stop" ]; then
  for comm in /proc/[0-9]*/comm; do
    if [ "$(cat "$comm" 2>/dev/null)" = "MobileShell.exe" ]; then
      pid=${comm#/proc/}; kill "${pid%/comm}" 2>/dev/null || true
    fi
  done
else
  nohup "$(dirname "$0")/MobileShell.exe" >/dev/null 2>&1 &
fi
EOF
cat > "$shell/MobileShell.exe" <<'EOF'
#!/bin/sh
# Stand-in for the shell: a process named MobileShell.exe that idles until MenuLauncher.exe -stop.
while :; do sleep 1; done
EOF
chmod +x "$shell/MenuLauncher.exe" "$shell/MobileShell.exe"

cp "$here/device/sky.png" "$here/device/field.jpg" "$sense/Config/Images/"

# Menus: data.xml gives the menu's size (screen minus PortHeight or LandWidth) and each panel's
# menu script; preview.png is its thumbnail.
menu_data() { # folder PortHeight LandWidth then FileName MenuScript pairs
  local folder=$1 port=$2 land=$3; shift 3
  { echo '<?xml version="1.0" encoding="utf-8"?>'
    echo '<Settings>'
    echo "  <Config><Set Name=\"PortHeight\" Value=\"$port\" /><Set Name=\"LandWidth\" Value=\"$land\" /></Config>"
    echo '  <Panels>'
    while [ $# -gt 0 ]; do echo "    <Panel FileName=\"$1\" MenuScript=\"$2\" />"; shift 2; done
    echo '  </Panels>'
    echo '</Settings>'; } > "$folder/data.xml"
  cp "$here/device/preview.png" "$folder/"
}
menu_data "$menus/Spb Default" 76 50 LockScreen.xml MenuBar Launcher.xml MenuBarPrograms
menu_data "$menus/Sense Bar" 50 40 LockScreen.xml '$MobileSense.Menu.SenseBar.Main' \
  LockScreen2.xml '$MobileSense.Menu.SenseBar.Main' Launcher.xml '$MobileSense.Menu.SenseBar.Programs'
cat > "$menus/Sense Bar/Scripts/MobileSense_Menu_SenseBar.xml" <<'EOF'
<?xml version="1.0" encoding="utf-8"?>
<Layouts>
  <Dialog Name="$MobileSense.Menu.SenseBar.Main" Skin="$MobileSense.Menu" />
  <Dialog Name="$MobileSense.Menu.SenseBar.Programs" Skin="$MobileSense.Menu" />
</Layouts>
EOF
echo "Sense Bar" > "$menus/Sense Bar/va_bkg_now.dat"
echo "Sense Bar" > "$menus/Sense Bar/qa_bkg_now.dat"
(cd "$menus/Sense Bar/Scripts" && zip -q ../mobilesense_menu.zip MobileSense_Menu_SenseBar.xml)

# The registry: Mono keeps a key as a folder (lower case) with its values in values.xml.
install_dir() { # key folder, install folder
  mkdir -p "$target/registry/LocalMachine/software/$1"
  printf '<values>\n<value name="InstallDir"\ntype="string">%s</value>\n</values>\n' "$2" \
    > "$target/registry/LocalMachine/software/$1/values.xml"
}
install_dir "spb software house 2/spb mobile shell" "$shell"
install_dir "apps/milevio mobilesense" "$sense"
echo "Device folder made: $target"
