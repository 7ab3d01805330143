#!/usr/bin/env bash
# Starts the service (./start.sh service) or the client (./start.sh client [-min]) the way this
# machine runs them, once ./build.sh has built them. Both run in the network namespace "selnevik",
# which has only the loopback device: under Mono this machine's host name resolves to its network
# addresses, while in that namespace it resolves to 127.0.0.1 (/etc/hosts). So the two programs
# find each other through the host name and nothing leaves loopback.
set -euo pipefail
cd "$(dirname "$0")"
out=$PWD/DalbeTix/src/bin/Debug/net48
if [ "$(ip netns identify)" != selnevik ]; then
  ip netns add selnevik 2>/dev/null || true
  ip netns exec selnevik ip link set lo up
  exec ip netns exec selnevik "$0" "$@"
fi
export WMI_REPOSITORY=${WMI_REPOSITORY:-$PWD/stubs/Management/Repository}
export MONO_EVENTLOG_TYPE=${MONO_EVENTLOG_TYPE:-local:$PWD/eventlog}
export MONO_IOMAP=all
case "${1:-}" in
  service)
    # Installed (for the client's service control stand-in) and run in the foreground;
    # kill -TERM the process id in the lock file to stop it.
    mono "$out/Service/InstallUtil.exe" "$out/Service/WelsaLio.exe"
    exec mono-service --debug -l:"${XDG_DATA_HOME:-$HOME/.local/share}/services/SelneVik.lock" -d:"$out/Service" "$out/Service/WelsaLio.exe" ;;
  client)
    shift
    cd "$out"
    if [ -n "${DISPLAY:-}" ]; then exec mono SelneVik.exe "$@"; fi
    exec xvfb-run -a mono SelneVik.exe "$@" ;;
  *)
    echo "usage: $0 service | client [-min]" >&2
    exit 2 ;;
esac
