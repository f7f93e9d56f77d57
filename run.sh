#!/bin/bash
# Builds and serves the site on http://127.0.0.1:8085/step1cont.aspx until stopped (Ctrl-C), with
# the postal service stand-in on 127.0.0.1:8086. The site runs from a copy in /tmp/step1cont/site,
# with the sign-in stand-in, so its data file changes there; error e-mails land in
# /tmp/step1cont/mail. "./run.sh test" serves it with the tests' data file, runs the tests, stops.
set -e
cd "$(dirname "$0")"
run=/tmp/step1cont
dotnet build src/App.vbproj -nologo -v q
dotnet build stubs/usps/Usps.vbproj -nologo -v q
rm -rf $run && mkdir -p $run/mail $run/nginx && cp -r src $run/site && cp stubs/signin.aspx $run/site/
[ "$1" != test ] || cp tests/profiles.xml $run/site/App_Data/
cat > $run/nginx.conf <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/nginx/error.log;
events {}
http {
    access_log off;
    client_body_temp_path $run/nginx;
    fastcgi_temp_path $run/nginx;
    proxy_temp_path $run/nginx;
    server {
        listen 127.0.0.1:8085;
        root $run/site;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:8087;
        }
    }
}
CONF
trap 'kill $(jobs -p) 2>/dev/null; wait' EXIT
export PATH="$PWD/stubs:$PATH" MONO_IOMAP=all
mono stubs/usps/bin/Usps.exe 8086 stubs/usps/addresses.txt &
fastcgi-mono-server4 /applications=/:$run/site /socket=tcp:127.0.0.1:8087 > $run/fastcgi.log 2>&1 &
nginx -e $run/nginx/error.log -c $run/nginx.conf &
if [ "$1" = test ]; then
    # The first request compiles the page.
    curl -s -o $run/first.html --retry 30 --retry-connrefused --retry-delay 1 -m 120 http://127.0.0.1:8085/step1cont.aspx
    dotnet test tests -nologo -v q
else
    echo "Serving http://127.0.0.1:8085/step1cont.aspx (Ctrl-C stops)"
    wait
fi
