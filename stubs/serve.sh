#!/usr/bin/env bash
# STAND-IN for the servers the programs download from: the vendor's download server (BelsaTra) and
# the LanveTix update server (Updater). It lays out a folder as the programs' URLs say, serves it
# with python3's static web server on 127.0.0.1, and points the programs' settings at it (Mono
# keeps VB's settings in ~/.mono/registry).
#   bash stubs/serve.sh [port] [version]   (port 8765 and update version 1.0.0 unless given)
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
port=${1:-8765}
version=${2:-1.0.0}
site=$(mktemp -d)
dotnet build "$here/DriverInstaller" -nologo -v q >/dev/null
dotnet build "$here/LanveTixHost" -nologo -v q >/dev/null
mkdir -p "$site/UserFiles/LanveTix/Debug" "$site/updater"
# The update package (release and Debug paths): an LCDSysInfo folder, the host stand-in as
# LanveTix.exe, and the updater's own files, which the updater skips; updater.php is the reply.
# The driver packages: the stand-in installer as install-driver.bat, beside the driver's files.
python3 - "$site" "$here/DriverInstaller/bin/Debug/net48/DriverInstaller.exe" "$here/LanveTixHost/bin/Debug/net48" "$version" <<'PY'
import sys, zipfile
site, installer, host, version = sys.argv[1:]
package = f'LanveTix_{version}.zip'
for folder in ('UserFiles/LanveTix', 'UserFiles/LanveTix/Debug'):
    with zipfile.ZipFile(f'{site}/{folder}/{package}', 'w') as z:
        z.write(f'{host}/LanveTixHost.exe', 'LanveTix.exe')
        z.write(f'{host}/LanveTixPlugin.dll', 'LanveTixPlugin.dll')
        z.writestr('LCDSysInfo/version.txt', f'LanveTix {version} ({folder})\n')
        z.writestr('LanveTix_Updater.exe', '')
        z.writestr('Ionic.Zip.dll', '')
open(f'{site}/updater/updater.php', 'w').write(f'[ok,{package},{version},stand-in]')
for version in ('1.0', '2.0'):
    with zipfile.ZipFile(f'{site}/UserFiles/Driver_Install_{version}.zip', 'w') as z:
        z.write(installer, 'install-driver.bat')
        z.writestr('lcdsysinfo.inf', f'; LCDSysInfo driver {version} (stand-in)\n')
        z.writestr('lcdsysinfo.cat', f'stand-in catalog {version}\n')
PY
csharp -r:Microsoft.VisualBasic -e "foreach (var server in new[] {\"DownloadServer\", \"UpdateServer\"}) Microsoft.VisualBasic.Interaction.SaveSetting(\"rtss_window\", \"General\", server, \"http://127.0.0.1:$port\");"
echo "Serving $site on http://127.0.0.1:$port"
exec python3 -m http.server "$port" --bind 127.0.0.1 --directory "$site"
