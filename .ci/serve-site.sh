#!/usr/bin/env bash
# Serves one ASP.NET site folder on 127.0.0.1:<port> with fastcgi-mono-server4 behind nginx, in the foreground.
# usage: .ci/serve-site.sh <site folder> <port> [<folder the site runs in>]
# The site's code reads fixed Windows paths such as c:\SOLDAREN\Replic\Config.xml. Under Mono (MONO_IOMAP=all)
# such a path is relative to the current folder: File.Exists looks for a file of that literal name, a FileStream
# for c:/SOLDAREN/Replic/Config.xml. The site runs in a folder holding each sample of <part>/config (listed in its
# file "paths": sample file, then the Windows path) in both forms.
set -euo pipefail
site=$(readlink -f "$1"); port=$2; run=${3:-$(mktemp -d)}
fcgi=$((port + 1000))
conf=$(mktemp -d)
cat > "$conf/nginx.conf" <<NGINX
daemon off;
pid $conf/nginx.pid;
error_log $conf/error.log;
events { worker_connections 64; }
http {
  access_log off;
  client_body_temp_path $conf/body; fastcgi_temp_path $conf/fastcgi; proxy_temp_path $conf/proxy;
  uwsgi_temp_path $conf/uwsgi; scgi_temp_path $conf/scgi;
  server {
    listen 127.0.0.1:$port;
    root $site;
    location / {
      fastcgi_pass 127.0.0.1:$fcgi;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
NGINX
# Mono's OleDb (039's database path) is not implemented: its connections throw, and then throw again in their
# finalizer, which would end the server under the default policy. The server's copy runs under the legacy policy.
cp /usr/lib/mono/4.5/fastcgi-mono-server4.exe "$conf/"
cat > "$conf/fastcgi-mono-server4.exe.config" <<CONFIG
<?xml version="1.0" encoding="utf-8"?>
<configuration>
  <dllmap dll="fpm_helper" target="libfpm_helper.so"/>
  <runtime><legacyUnhandledExceptionPolicy enabled="1"/></runtime>
</configuration>
CONFIG
cd "$run"
if [ -f "$site/../config/paths" ]; then
  while read -r sample winpath; do
    [ -n "$sample" ] || continue
    mkdir -p "$(dirname "$winpath")" && cp "$site/../config/$sample" "$winpath"
    mkdir -p "$(dirname "${winpath//\\//}")" && cp "$site/../config/$sample" "${winpath//\\//}"
  done < "$site/../config/paths"
fi
export MONO_IOMAP=all
mono "$conf/fastcgi-mono-server4.exe" /applications=/:"$site" /socket=tcp:127.0.0.1:$fcgi > "$conf/fastcgi.log" 2>&1 &
nginx -c "$conf/nginx.conf" &
trap 'kill $(jobs -p) 2>/dev/null; exit' INT TERM
trap 'kill $(jobs -p) 2>/dev/null' EXIT
wait
