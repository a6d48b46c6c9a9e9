#!/bin/bash
# Starts ZFD Mini Inventory with Mono on a workstation folder: by default a copy of the sample
# workstation (stubs/workstation), made at the first start in ${TMPDIR:-/tmp}/zfd-workstation and kept
# after; or the folder given, which gets a copy of the sample when it does not exist yet.
# The run's working directory is that folder (log, licence file, wmi.ini, directory.xml), and its
# registry folder is the program's registry (MONO_REGISTRY_PATH). It builds first where needed.
set -e
root="$(cd "$(dirname "$0")" && pwd)"
folder="$(realpath -m "${1:-${TMPDIR:-/tmp}/zfd-workstation}")"
dotnet build "$root/ZFDMiniInventory.slnx" --nologo -v q > /tmp/zfd-build.log || { cat /tmp/zfd-build.log; exit 1; }
[ -d "$folder" ] || cp -r "$root/stubs/workstation" "$folder"
cd "$folder"
MONO_REGISTRY_PATH="$folder/registry" exec mono "$root/ZFDMiniInventory/src/bin/Debug/net48/ZFDMiniInventory.exe"
