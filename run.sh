#!/usr/bin/env bash
# Starts a program of the suite (see README):
#   bash run.sh renvinor <user> <password> <OPTION> [params...]
#   bash run.sh syravan <user> <password> <OPTION> [0]
#   bash run.sh guardataws [port]     GuarDataService on http://127.0.0.1:<port, 8080>/GuarDataService.asmx
# Windows Forms programs run under Mono, on this display or, without one, under Xvfb.
set -eu
cd "$(dirname "$0")"
export MONO_IOMAP=all
program=${1:-}
[ $# -gt 0 ] && shift
gui() {
  if [ -n "${DISPLAY:-}" ]; then mono "$@"; else xvfb-run -a mono "$@"; fi
}
case "$program" in
  renvinor)
    dotnet build 002_AUDRenviNor/src -nologo -v:q >/dev/null
    cd 002_AUDRenviNor/src/bin/Debug/net48
    gui AUDRenviNor.exe "$@" ;;
  syravan)
    dotnet build 004_AuditaNETForms/src -nologo -v:q >/dev/null
    cd 004_AuditaNETForms/src/bin/Debug/net48
    gui SyraVan.exe "$@" ;;
  guardataws)
    # The site: the markup, Web.config and Config.xml, the assemblies in bin/, and the stand-in's data at its root
    # (an ASP.NET application's base directory). mono-fastcgi-server4 serves it behind nginx, both on 127.0.0.1.
    port=${1:-8080}
    dotnet build 006_LorvavexGuarDataWS/src -nologo -v:q >/dev/null
    out=006_LorvavexGuarDataWS/src/bin/Debug/net48
    site=$PWD/006_LorvavexGuarDataWS/src/bin/site
    mkdir -p "$site/bin" "$site/run"
    cp 006_LorvavexGuarDataWS/src/{GuarDataService.asmx,Web.config,Config.xml} "$site/"
    cp "$out"/*.dll "$site/bin/"
    cp -r "$out"/Seed "$out"/Projects.sys "$out"/Lorvavex.xml "$out"/ConsoftCorp.xml "$site/"
    fastcgi-mono-server4 --applications=/:"$site" --socket=tcp:127.0.0.1:$((port + 1000)) > "$site/run/fastcgi.log" 2>&1 &
    fastcgi=$!
    cat > "$site/run/nginx.conf" <<CONF
pid $site/run/nginx.pid;
error_log $site/run/nginx-error.log;
events {}
http {
  access_log off;
  client_body_temp_path $site/run;
  fastcgi_temp_path $site/run;
  server {
    listen 127.0.0.1:$port;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME $site\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass 127.0.0.1:$((port + 1000));
    }
  }
}
CONF
    trap 'kill $fastcgi 2>/dev/null' EXIT
    echo "GuarDataService: http://127.0.0.1:$port/GuarDataService.asmx"
    nginx -c "$site/run/nginx.conf" -g 'daemon off;' ;;
  *)
    echo "usage: bash run.sh renvinor|syravan <user> <password> <OPTION> [params...] | guardataws [port]" >&2
    exit 2 ;;
esac
