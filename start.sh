#!/usr/bin/env bash
# Starts the user edit page: builds it when needed, then serves a copy of the site and its data (the
# directory stand-in's sample accounts among them) with Mono's ASP.NET host, fastcgi-mono-server4, behind
# nginx, both on 127.0.0.1, until stopped (Ctrl-C); both servers are then stopped by their PIDs.
# PORT (default 8080) is nginx's port, the host takes PORT+1; SCRATCH (default: a new temporary folder)
# holds the copy of the site, HOME, TMPDIR and nginx's files. Tracked files stay unchanged.
set -euo pipefail
root="$(cd "$(dirname "$0")" && pwd)"
port="${PORT:-8080}"
scratch="${SCRATCH:-$(mktemp -d)}"
if [ ! -f "$root/site/bin/App.dll" ] || [ -n "$(find "$root/src" "$root/stubs" -type f -newer "$root/site/bin/App.dll" -not -path '*/obj/*' -not -path '*/bin/*')" ]; then
    dotnet build "$root/src/App.vbproj" -nologo -v q
fi
mkdir -p "$scratch/home" "$scratch/tmp" "$scratch/nginx"
cp -r "$root/site" "$scratch/site"
cp "$root/stubs/DirectoryStandIn/sample-directory.xml" "$scratch/site/App_Data/directory.xml"
chmod -R a+rX "$scratch"
sed -e "s|@PORT@|$port|; s|@FASTCGI@|$((port + 1))|; s|@ROOT@|$scratch/site|; s|@SCRATCH@|$scratch/nginx|g" "$root/nginx.conf" > "$scratch/nginx/nginx.conf"
export HOME="$scratch/home" TMPDIR="$scratch/tmp"
fastcgi-mono-server4 --applications=/:"$scratch/site" --socket=tcp:127.0.0.1:$((port + 1)) &
host=$!
nginx -c "$scratch/nginx/nginx.conf" -p "$scratch/nginx" -e "$scratch/nginx/error.log" -g "daemon off;" &
web=$!
trap 'kill $host $web 2>/dev/null || true' EXIT
trap 'exit 0' INT TERM
echo "Open http://127.0.0.1:$port/admin/passwordresetportal/users/edit.aspx?id=jsmith"
wait
