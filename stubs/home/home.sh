#!/bin/bash
# Stand-in home of the document server (the folder of uf90manager.exe), for running the manager
# here. "home.sh DIR" lays DIR out around a copy of the built uf90manager.exe (from the stand-ins
# in stubs/, after build.sh); "home.sh DIR run [switches]" also starts the licensing-server
# stand-in if it is not up and starts the manager there with the environment it needs.
set -e  # files are copied only when newer: a running twin keeps its file
R=$(cd "$(dirname "$0")/../.." && pwd)
D=$(mkdir -p "$1" && cd "$1" && pwd)
B=bin/Debug/net48
mkdir -p "$D/rt/proc" "$D/prog" "$D/supserver" "$D/web/en-us/documentation"
cp -pu --remove-destination "$R"/002_uf90manager/src/$B/*.{exe,dll,config} "$R/stubs/kernel32/libkernel32.so" "$D/"
cp -pu --remove-destination "$R/stubs/uf90drun/$B/uf90drun.exe" "$R/stubs/pxpreg/$B/pxpreg.exe" "$D/rt/"
cp -pu --remove-destination "$R/stubs/uf90c/$B/uf90c.exe" "$D/"
cp -pu --remove-destination "$R/stubs/uf90drun/bin/proc/uf90drun.exe" "$D/rt/proc/"
for f in "$R"/001_uf90ss/src/$B/*.{exe,dll,config}; do [ -f "$f" ] && cp -pu --remove-destination "$f" "$D/supserver/" || :; done
printf '[runtime]\r\nhome=%s\r\n' "$D" > "$D/rt/runtime.ini"
for p in uflist ufaa cpaa; do echo "stand-in program file, run by rt/uf90drun.exe" > "$D/prog/$p.pv"; done
for f in deliver.ini forms.ini email.ini subst ufparam.txt prog/mailcall; do printf '; default %s\r\n' "${f##*/}" > "$D/$f.sds"; done
printf '[apache]\r\nport=8284\r\nsecure=0\r\n' > "$D/uf90d.ini.sds"
echo '<html><body><h1>Server manual</h1></body></html>' > "$D/web/en-us/documentation/index.html"
[ "$2" = run ] || exit 0
shift 2
: "${LICPORT:=18181}"
if ! (exec 3<>/dev/tcp/127.0.0.1/$LICPORT) 2>/dev/null; then
  nohup mono "$R/stubs/licserver/$B/licserver.exe" $LICPORT >"$D/licserver.log" 2>&1 &
  sleep 1
fi
export MONO_IOMAP=all ComSpec="$R/stubs/cmd/$B/cmd.exe" appdata="${appdata:-$D/appdata}"
export COMSPEC="$ComSpec"  # the code reads it under both names; Linux names are case-sensitive
export MONO_PATH="$D/supserver${MONO_PATH:+:$MONO_PATH}"  # supserver\uf90ss.exe, run by a "\" path, finds its dlls
export http_proxy=http://127.0.0.1:$LICPORT XDG_OPEN_LOG="${XDG_OPEN_LOG:-$D/opened.txt}"
export PATH="$R/stubs/net/$B:$R/stubs/taskkill/$B:$R/stubs/xdg-open:$PATH"
exec mono "$D/uf90manager.exe" "$@"
