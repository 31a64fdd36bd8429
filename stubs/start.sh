#!/usr/bin/env bash
# Start command: builds if needed, starts the API stand-in (stubs/ApiServer) and Debian's rclone as the
# WebDAV server on 127.0.0.1, points Sync's setting XmlRpcHost at the stand-in, writes what a
# successful login leaves behind for the stand-in account (stubs/FirstLogin: frmLogin's WPF boxes
# cannot open under Mono), and opens the program under Mono (under Xvfb where there is no display).
set -euo pipefail
root="$(cd "$(dirname "$0")/.." && pwd)"
api_port=${API_PORT:-8450}
dav_port=${DAV_PORT:-8451}
user=demo@correoplus.test password=demo instance=correoplus.test
app="$root/CorreoPlusDesktop/bin/Debug/net48"
login="$root/stubs/FirstLogin/bin/Debug/net48"
api="$root/stubs/ApiServer/bin/Debug/net48"
for p in CorreoPlusDesktop/CorreoPlusDesktop.vbproj stubs/FirstLogin/FirstLogin.vbproj stubs/ApiServer/ApiServer.vbproj; do
  [ -d "$root/$(dirname "$p")/bin" ] || dotnet build "$root/$p" -nologo -v q
done
export MONO_IOMAP=all LANG=es_ES.UTF-8

data="${XDG_DATA_HOME:-$HOME/.local/share}/CorreoPlusDesktop.servers"
mkdir -p "$data/webdav"
sed "s#{WEBDAV}#http://127.0.0.1:$dav_port#; s#{FTP}#127.0.0.1:2121#" "$root/stubs/accounts.xml" > "$data/accounts.xml"
mono "$api/ApiServer.exe" "$api_port" "$data/accounts.xml" &
rclone serve webdav "$data" --addr "127.0.0.1:$dav_port" --dir-cache-time 0s --user "$user" --pass "$password" &
trap 'kill $(jobs -p) 2>/dev/null' EXIT

cat > "$app/Correo Plus Desktop.exe.config" <<CONFIG
<?xml version="1.0" encoding="utf-8"?>
<configuration>
  <configSections>
    <sectionGroup name="applicationSettings" type="System.Configuration.ApplicationSettingsGroup, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089">
      <section name="Sync.My.Settings" type="System.Configuration.ClientSettingsSection, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089" />
    </sectionGroup>
  </configSections>
  <applicationSettings>
    <Sync.My.Settings>
      <setting name="XmlRpcHost" serializeAs="String"><value>http://127.0.0.1:$api_port</value></setting>
    </Sync.My.Settings>
  </applicationSettings>
</configuration>
CONFIG

mono "$login/Correo Plus Desktop.exe" "$user" "$password" "$instance" "http://127.0.0.1:$dav_port"
if [ -n "${DISPLAY:-}" ]; then
  mono "$app/Correo Plus Desktop.exe"
else
  xvfb-run -a mono "$app/Correo Plus Desktop.exe"
fi
