#!/usr/bin/env bash
# Installs what is missing, builds the site, starts PostgreSQL with the schema and the host
# (fastcgi-mono-server4 behind nginx on 127.0.0.1:8080), and returns once the page answers.
set -e
cd "$(dirname "$0")"
root=$PWD
missing=""
for pkg in mono-complete mono-fastcgi-server4 nginx-light postgresql curl; do
    dpkg -s $pkg >/dev/null 2>&1 || missing="$missing $pkg"
done
if [ -n "$missing" ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing >/dev/null
fi
dotnet build src/App.vbproj -nologo -v q
npm ci --no-audit --no-fund --loglevel=error
mkdir -p src/Theme1 src/CSS src/Scripts/FusionCharts
cp node_modules/jquery/dist/jquery.min.js src/Theme1/Base.js
cp node_modules/jquery-datetimepicker/build/jquery.datetimepicker.full.min.js src/Scripts/jquery.datetimepicker.js
cp node_modules/jquery-datetimepicker/build/jquery.datetimepicker.min.css src/CSS/jquery.datetimepicker.css
cp node_modules/fusioncharts/fusioncharts{,.charts,.widgets}.js src/Scripts/FusionCharts/

pg_ctlcluster 15 main start 2>/dev/null || true
cd /tmp
su postgres -c "psql -tAc \"SELECT 1 FROM pg_roles WHERE rolname = 'emr'\"" | grep -q 1 ||
    su postgres -c "psql -qc \"CREATE ROLE emr LOGIN PASSWORD 'emr'\""
su postgres -c "psql -tAc \"SELECT 1 FROM pg_database WHERE datname = 'emr'\"" | grep -q 1 ||
    su postgres -c "createdb -O emr emr"
cd "$root"
PGOPTIONS="-c client_min_messages=warning" psql -q -v ON_ERROR_STOP=1 "postgresql://emr:emr@localhost/emr" -f src/App_Data/Schema.sql

mkdir -p .run
pkill -f '/.run/nginx.conf' || true
pkill -f fastcgi-mono-server4 || true
sleep 1
cat > .run/nginx.conf <<CONF
pid $root/.run/nginx.pid;
error_log $root/.run/nginx-error.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:8080;
        root $root/src;
        location / {
            fastcgi_pass 127.0.0.1:9000;
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
        }
    }
}
CONF
PATH="$root/stubs:$PATH" MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 \
    > .run/host.log 2>&1 &
nginx -c "$root/.run/nginx.conf"
for i in $(seq 120); do
    curl -sf -o /dev/null http://127.0.0.1:8080/AnaestheticMachineVitalSigns.aspx && { echo "site: http://127.0.0.1:8080/AnaestheticMachineVitalSigns.aspx"; exit 0; }
    sleep 1
done
echo "the page did not answer; see .run/host.log" >&2
exit 1
