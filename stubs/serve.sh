#!/usr/bin/env bash
# STAND-IN for the servers the programs download from: the vendor's download server (BelsaTra).
# It lays out a folder as the program's URLs say, serves it with python3's static web server on
# 127.0.0.1, and points the program's setting at it (Mono keeps VB's settings in ~/.mono/registry).
#   bash stubs/serve.sh [port]        (port 8765 unless given; Ctrl+C stops it)
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
port=${1:-8765}
site=$(mktemp -d)
dotnet build "$here/DriverInstaller" -nologo -v q >/dev/null
mkdir -p "$site/UserFiles"
# The driver packages: the stand-in installer as install-driver.bat, beside the driver's files.
python3 - "$site" "$here/DriverInstaller/bin/Debug/net48/DriverInstaller.exe" <<'PY'
import sys, zipfile
site, installer = sys.argv[1:]
for version in ('1.0', '2.0'):
    with zipfile.ZipFile(f'{site}/UserFiles/Driver_Install_{version}.zip', 'w') as z:
        z.write(installer, 'install-driver.bat')
        z.writestr('lcdsysinfo.inf', f'; LCDSysInfo driver {version} (stand-in)\n')
        z.writestr('lcdsysinfo.cat', f'stand-in catalog {version}\n')
PY
csharp -r:Microsoft.VisualBasic -e "Microsoft.VisualBasic.Interaction.SaveSetting(\"rtss_window\", \"General\", \"DownloadServer\", \"http://127.0.0.1:$port\");"
echo "Serving $site on http://127.0.0.1:$port"
exec python3 -m http.server "$port" --bind 127.0.0.1 --directory "$site"
