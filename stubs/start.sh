#!/bin/bash
# Starts the updater the way Skyttecenteret does, with the stand-ins that the job needs:
#   stubs/start.sh program <version>   a program update to <version>
#   stubs/start.sh database            a database import
# Skyttecenteret's folder is $WORK/app (WORK defaults to ${TMPDIR:-/tmp}/skyttecenteret); the updater is copied
# there and runs there, on $DISPLAY, in a private network namespace: loopback, and a network link unless NETWORK=down.
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
tmp=${TMPDIR:-/tmp}
WORK=${WORK:-$tmp/skyttecenteret}
app=$WORK/app
build() { echo "$root/$1/bin/Debug/net48/$(basename "$1").exe"; }
[ -f "$root/tests/bin/Debug/net48/Tests.dll" ] || dotnet build "$root/tests" >&2
mkdir -p "$app" "$WORK/data" "$WORK/server/program/skyttecenteret2"
cp -r "$root/src/bin/Debug/net48/." "$app/"
skyttecenteret=$(build stubs/Skyttecenteret)

# HKEY_CURRENT_USER as Skyttecenteret leaves it; Mono keeps it under ~/.mono/registry
registry() {
  mkdir -p "$HOME/.mono/registry/CurrentUser/$1"
  printf '<values>\n<value name="%s" type="%s">%s</value>\n</values>\n' "$2" "$3" "$4" > "$HOME/.mono/registry/CurrentUser/$1/values.xml"
}
registry ammo appPath string "$app/"

case "$1" in
program)
  registry ammo/update program int 1
  printf %s "$2" > "$tmp/skyttecenteretversion2.txt"
  cp "$skyttecenteret" "$WORK/server/program/skyttecenteret2/"
  [ -f "$app/Skyttecenteret.exe" ] || cp "$skyttecenteret" "$app/"
  export http_proxy=http://127.0.0.1:8080
  standin="mono $(build stubs/UpdateServer) $WORK/server 8080" port=8080 ;;
database)
  registry ammo/update database int 1
  [ -f "$WORK/data/skyttecenteret" ] || echo "skyttecenteret database" > "$WORK/data/skyttecenteret"
  # a native Skyttecenteret.exe, so that the updater finds a process of that name
  mkbundle --simple --no-machine-config --no-config -o "$app/Skyttecenteret.exe" "$skyttecenteret" > /dev/null
  echo "WORKGROUP:$(id -un):password" > "$WORK/ntlm-users"
  export NTLM_USER_FILE=$WORK/ntlm-users
  standin="mono $(build stubs/SqlExpress) $WORK/data" port=1433 ;;
*)
  echo "usage: $0 program <version> | database" >&2; exit 2 ;;
esac

cd "$app"
export standin port NETWORK
exec unshare -n bash -c '
  ip link set lo up
  [ "$NETWORK" = down ] || { ip link add net0 type veth peer name net1; ip link set net0 up; }
  $standin &
  until (: > /dev/tcp/127.0.0.1/$port) 2> /dev/null; do sleep 0.2; done
  mono SkyttecenteretUpdater.exe
  kill %1 2> /dev/null || true'
