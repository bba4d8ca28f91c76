#!/usr/bin/env bash
# Both web applications under Mono's ASP.NET (fastcgi-mono-server4 behind nginx, on 127.0.0.1)
# with the stand-ins from stubs/.
#   bash backend.sh install  the Debian packages (apt-get update first)
#   bash backend.sh test     install, build and run all the tests
#   bash backend.sh start    build, then up
#   bash backend.sh up       start all (SQL Server stand-in on 1433, report server stand-in on
#                            9150 and 9151, fastcgi on 9000, nginx on 8080) and print both URLs
#   bash backend.sh stop     stop all that up started
# BACKEND_RUN names the folder of the logs, pids and catalogs (data/BDLoc.db, data/BDPdv.db);
# .run by default.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
run=${BACKEND_RUN:-$root/.run}

stop() {
    for pid in "$run"/*.pid; do
        [ -f "$pid" ] || continue
        local id
        id=$(cat "$pid")
        rm -f "$pid"
        kill "$id" 2>/dev/null || true
        for _ in $(seq 50); do kill -0 "$id" 2>/dev/null || break; sleep 0.1; done
    done
}

start() { # name, then the command: runs it in the background with its log and pid in $run
    local name=$1
    shift
    setsid "$@" > "$run/$name.log" 2>&1 &
    echo $! > "$run/$name.pid"
}

listening() {
    for _ in $(seq 150); do (exec 3<> "/dev/tcp/127.0.0.1/$1") 2>/dev/null && return; sleep 0.2; done
    echo "nothing listens on port $1: see $run/*.log" >&2
    return 1
}

case "${1:-}" in
install)
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends mono-runtime mono-mcs \
        mono-fastcgi-server4 libmono-system-data4.0-cil libmono-system-web-extensions4.0-cil nginx-light sqlite3 ;;
test)
    bash "$0" install
    dotnet build "$root/Backend.slnx"
    dotnet test --no-build "$root/tests/Backend.Tests" ;;
start)
    dotnet build "$root/Backend.slnx"
    bash "$0" up ;;
up)
    stop
    mkdir -p "$run/tmp"
    # The host works in /C, which stands for drive C: Mid(CurDir(), 1, 2) is "/C", so the
    # reports of SiePdvWeb go to /C/SierraDocs/Pdv/Pdf/Reps/, and SieArgWeb downloads to
    # C:\SierraDocs\Reps\Pos\, that is /C/C:/SierraDocs/Reps/Pos/. The folders are made here, as
    # an installation has them.
    mkdir -p /C/SierraDocs/Pdv/Pdf/Reps /C/SierraDocs/Reps/Pos "/C/C:/SierraDocs/Reps/Pos"
    start sqlserver dotnet "$root/stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll" "$run/data" 1433 \
        "BDLoc=$root/src/SieArgWeb/App_Data/BDLoc.sql" "BDPdv=$root/src/SiePdvWeb/App_Data/BDPdv.sql"
    start reportserver dotnet "$root/stubs/ReportServer/bin/Debug/net10.0/ReportServer.dll" "$run/reps" 9151
    (cd /C && MONO_IOMAP=all start fastcgi fastcgi-mono-server4 /socket=tcp:127.0.0.1:9000 \
        "/applications=/SieArgWeb:$root/src/SieArgWeb,/SiePdvWeb:$root/src/SiePdvWeb")
    cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx.log;
events {}
http {
    access_log off;
    client_body_temp_path $run/tmp; fastcgi_temp_path $run/tmp; proxy_temp_path $run/tmp;
    uwsgi_temp_path $run/tmp; scgi_temp_path $run/tmp;
    server {
        listen 127.0.0.1:8080;
        root $root;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:9000;
        }
    }
}
CONF
    nginx -c "$run/nginx.conf"
    for port in 1433 9150 9151 9000 8080; do listening $port; done
    echo "SieArgWeb: http://127.0.0.1:8080/SieArgWeb/Default.aspx"
    echo "SiePdvWeb: http://127.0.0.1:8080/SiePdvWeb/Default.aspx" ;;
stop)
    stop ;;
*)
    sed -n '4,11p' "$0"
    exit 2 ;;
esac
