#!/usr/bin/env bash
# Builds every part, makes the databases afresh from their scripts and serves every application
# on http://localhost/ (port 80): Mono's FastCGI server behind nginx, in the foreground until stopped.
set -euo pipefail
top=$(cd "$(dirname "$0")" && pwd)
run="$top/.run"
cd "$top"

dotnet build Enterprise.sln -nologo -v q

shopt -s globstar
for script in **/App_Data/*.sql; do
  rm -f "${script%.sql}.db"
  sqlite3 "${script%.sql}.db" < "$script"
done

declare -A paths=(
  [QuabeTix]=QuabeTix
  [QuarilixInfoRetrieval]=Quarilix/InfoRetrieval/BusinessFacade
  [QuarilixQuestionnaire]=Quarilix/Questionnaire/BusinessFacade
  [QuarilixShopScraper]=Quarilix/ShopScraper/BusinessFacade
  [RaltaZo]=RaltaZo
  [QuarilixMatching]=Quarilix/Matching/BusinessFacade
)
apps=""
for name in "${!paths[@]}"; do
  [ -d "$top/${paths[$name]}" ] && apps="$apps,/$name:$top/${paths[$name]}"
done

rm -rf "$run"; mkdir -p "$run/eventlog" "$run/tmp"
cat > "$run/nginx.conf" <<CONF
worker_processes 1;
daemon off;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events { worker_connections 256; }
http {
  access_log off;
  client_body_temp_path $run/tmp/body;
  fastcgi_temp_path $run/tmp/fastcgi;
  proxy_temp_path $run/tmp/proxy;
  uwsgi_temp_path $run/tmp/uwsgi;
  scgi_temp_path $run/tmp/scgi;
  server {
    listen 80;
    server_name localhost;
    root $top;
    location / {
      fastcgi_pass 127.0.0.1:9000;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF

export MONO_IOMAP=all MONO_EVENTLOG_TYPE="local:$run/eventlog"
(cd "$run" && exec fastcgi-mono-server4 --applications="${apps#,}" --socket=tcp:127.0.0.1:9000 \
  > "$run/mono.log" 2>&1) &
mono_pid=$!
trap 'kill $mono_pid 2>/dev/null' EXIT
echo "Serving http://localhost/ (Ctrl+C stops)"
nginx -c "$run/nginx.conf"
