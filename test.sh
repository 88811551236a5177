#!/usr/bin/env bash
# Builds every part, then runs each test assembly under Mono (and Xvfb where no display is set),
# one test at a time, and ends with the line "N passed, N failed". As root, the tests run in a
# private mount namespace whose hosts file points ftp.narod.ru and ya.ru at this machine, where the
# upload tests start their FTP and HTTP servers. The tests run in the runner's own app domain: Mono
# can hang unloading a test domain whose timer thread the unload interrupts.
set -u
cd "$(dirname "$0")"
dotnet build NarodUploader.slnx -nologo -v q || exit 1
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
display() { if [ -n "${DISPLAY:-}" ]; then "$@"; else xvfb-run -a -s "-screen 0 480x640x24" "$@"; fi; }
hosts=$(mktemp)
{ cat /etc/hosts; echo "127.0.0.1 ftp.narod.ru ya.ru"; } > "$hosts"
hosted=()
[ "$(id -u)" != 0 ] || hosted=(unshare -m sh -c 'mount --bind "$0" /etc/hosts && exec "$@"' "$hosts")
status=0 log=$(mktemp)
for dll in */tests/bin/Debug/net48/*Tests.dll; do
  display "${hosted[@]}" mono "$runner" "$dll" -parallel none -noshadow -noappdomain | tee -a "$log"
  [ "${PIPESTATUS[0]}" = 0 ] || status=1
done
awk '/Total: /{gsub(",", ""); for (i = 1; i < NF; i++) { if ($i == "Total:") t += $(i+1); if ($i == "Skipped:") s += $(i+1)
       if ($i == "Failed:") f += $(i+1); if ($i == "Errors:") e += $(i+1) } }
     END { print t - f - s " passed, " f + e " failed" }' "$log"
rm -f "$log" "$hosts"
exit $status
