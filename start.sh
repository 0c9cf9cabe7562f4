#!/bin/bash
# Serves a site folder on 127.0.0.1:PORT with fastcgi-mono-server4 behind nginx: by default this
# repository's site/, built first; a folder given (a built copy) is served as it is.
# Stop it with Ctrl-C or SIGTERM.
# RUN names the folder for this run's registry, event log and server files (default: a new one).
set -e
port=${1:?usage: start.sh PORT [SITE]}
repo=$(cd "$(dirname "$0")" && pwd)
[ -n "$2" ] || dotnet build "$repo/site/App.vbproj" -v quiet -nologo -clp:ErrorsOnly
site=$(cd "${2:-$repo/site}" && pwd)
run=${RUN:-$(mktemp -d)}

# The Windows parts: paths with backslashes, the registry entry that says where the label program
# is installed (its stand-in; a 32-bit program's entry on the 64-bit Windows that stubs/win32
# reports), an event log kept as files, and Windows' name for the search path.
export MONO_IOMAP=all MONO_REGISTRY_PATH=$run/registry MONO_EVENTLOG_TYPE=local:$run/eventlog Path=$PATH
# Mono unloads the site, sessions and the running request with it, as soon as any Web.config
# changes; the Admin page rewrites User/Web.config within the request that fills the session.
export MONO_MANAGED_WATCHER=disabled
export LABEL_PROGRAM_HOME=$repo/stubs/labelprogram
key="$MONO_REGISTRY_PATH/LocalMachine/software/wow6432node/microsoft/windows/currentversion/app paths/easy.exe"
mkdir -p "$key" "$run/eventlog" "$run/nginx"
printf '<values>\n<value name="Path"\ntype="string">%s</value>\n</values>\n' "$LABEL_PROGRAM_HOME" > "$key/values.xml"

cat > "$run/nginx.conf" <<CONF
daemon off;
master_process off;
pid $run/nginx.pid;
error_log $run/nginx/error.log;
events {}
http {
    access_log $run/nginx/access.log;
    client_body_temp_path $run/nginx/body;
    fastcgi_temp_path $run/nginx/fastcgi;
    proxy_temp_path $run/nginx/proxy;
    uwsgi_temp_path $run/nginx/uwsgi;
    scgi_temp_path $run/nginx/scgi;
    server {
        listen 127.0.0.1:$port;
        root $site;
        location = / { rewrite ^ /Default.aspx last; }
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass unix:$run/fastcgi.sock;
        }
    }
}
CONF

fastcgi-mono-server4 /applications=/:"$site" /socket=unix:"$run/fastcgi.sock" > "$run/fastcgi.log" 2>&1 &
mono_pid=$!
PATH=$PATH:/usr/sbin nginx -e "$run/nginx/error.log" -c "$run/nginx.conf" &
nginx_pid=$!
trap 'kill $mono_pid $nginx_pid 2>/dev/null; wait' EXIT INT TERM
echo "Serving $site on http://127.0.0.1:$port/ (run folder: $run)"
wait
