#!/bin/bash
# Sets up and starts, on this machine, what ZalmeDor needs and can't have from outside: MariaDB with
# the IntraSell database, the mosquitto broker, the hosts the code names (www.errorreports.example,
# posapi.takeaway.com, pull-posapi.takeaway.com, sandbox-pull-posapi.takeaway.com, www.talsavik.example,
# www.vendor.example, talsavik-dev-hungrylama-at.azurewebsites.net) pointed at this machine, TLS for
# them from a local certificate authority (nginx in front of the platform stand-in, also on
# localhost:44398), and the platform stand-in (stubs/Platforms) on port $STUB_PORT (8088).
#   stubs/zalmedor.sh install   Debian packages (mono-complete mariadb-server mosquitto mosquitto-clients xvfb openbox nginx)
#   stubs/zalmedor.sh services  starts the services above
#   stubs/zalmedor.sh test      install, services, build, tests (on Xvfb)
#   stubs/zalmedor.sh start     services, build, then the program on $DISPLAY (Xvfb :99 with openbox when unset)
set -e
cd "$(dirname "$0")/.."
ROOT=$(pwd)
# The program's folders are written with backslashes (MONO_IOMAP maps them); Mono's native file
# watcher does not map them, its managed one (MONO_MANAGED_WATCHER) does.
export MONO_IOMAP=all MONO_MANAGED_WATCHER=1 LANG=de_AT.UTF-8 STUB_PORT=${STUB_PORT:-8088}
export STUB_DATA=${STUB_DATA:-/tmp/zalmedor-stub}
HOSTS="www.errorreports.example posapi.takeaway.com pull-posapi.takeaway.com sandbox-pull-posapi.takeaway.com www.talsavik.example
  www.vendor.example talsavik-dev-hungrylama-at.azurewebsites.net"

install() {
  export DEBIAN_FRONTEND=noninteractive
  dpkg -s mono-complete mariadb-server mosquitto mosquitto-clients xvfb openbox nginx >/dev/null 2>&1 ||
    { apt-get update -q && apt-get install -y -q mono-complete mariadb-server mosquitto mosquitto-clients xvfb openbox nginx; }
}

services() {
  service mariadb start >/dev/null 2>&1 || (mysqld_safe >/dev/null 2>&1 &)
  for i in $(seq 30); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
  mysql -uroot -e "CREATE DATABASE IF NOT EXISTS intrasell;
    CREATE USER IF NOT EXISTS 'intrasell'@'localhost' IDENTIFIED BY 'intrasell';
    GRANT ALL ON \`intrasell%\`.* TO 'intrasell'@'localhost'; FLUSH PRIVILEGES;"
  pgrep -x mosquitto >/dev/null || mosquitto -d
  for h in $HOSTS; do grep -q " $h\$" /etc/hosts || echo "127.0.0.1 $h" >> /etc/hosts; done
  CA=/var/lib/zalmedor-ca
  if [ ! -f $CA/ca.crt ]; then
    mkdir -p $CA
    openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=ZalmeDor local CA" -keyout $CA/ca.key -out $CA/ca.crt 2>/dev/null
    cp $CA/ca.crt /usr/local/share/ca-certificates/zalmedor-ca.crt
    update-ca-certificates >/dev/null
    cert-sync --quiet /etc/ssl/certs/ca-certificates.crt
  fi
  # The server certificate is made again whenever the list of hosts changes, so that it names them all.
  SAN=subjectAltName=$(for h in $HOSTS localhost; do printf "DNS:%s," $h; done)IP:127.0.0.1
  if [ "$(cat $CA/san.ext 2>/dev/null)" != "$SAN" ]; then
    openssl req -newkey rsa:2048 -nodes -subj "/CN=localhost" -keyout $CA/server.key -out $CA/server.csr 2>/dev/null
    echo "$SAN" > $CA/san.ext
    openssl x509 -req -in $CA/server.csr -CA $CA/ca.crt -CAkey $CA/ca.key -CAcreateserial -days 3650 -extfile $CA/san.ext -out $CA/server.crt 2>/dev/null
  fi
  cat > /etc/nginx/conf.d/zalmedor.conf <<NGINX
server { listen 80; server_name www.errorreports.example;
  location / { proxy_pass http://127.0.0.1:$STUB_PORT; proxy_set_header Host \$host; } }
server { listen 443 ssl; listen 44398 ssl; server_name $HOSTS localhost;
  ssl_certificate $CA/server.crt; ssl_certificate_key $CA/server.key;
  location / { proxy_pass http://127.0.0.1:$STUB_PORT; proxy_set_header Host \$host; } }
NGINX
  nginx -t -q && { nginx -s reload 2>/dev/null || nginx; }
  dotnet build -v q -nologo stubs/Platforms >/dev/null
  if ! (echo > /dev/tcp/127.0.0.1/$STUB_PORT) 2>/dev/null; then
    nohup mono stubs/Platforms/bin/Debug/net48/Platforms.exe > /tmp/zalmedor-stub-$STUB_PORT.log 2>&1 &
  fi
}

display() {
  if [ -z "$DISPLAY" ]; then
    export DISPLAY=:99
    pgrep -f "Xvfb :99" >/dev/null || { Xvfb :99 -screen 0 1600x1000x24 >/dev/null 2>&1 & sleep 2; }
    pgrep -x openbox >/dev/null || { openbox >/dev/null 2>&1 & sleep 1; }
  fi
}

case "$1" in
  install) install ;;
  services) services ;;
  test) install; services; display
        dotnet test tests/ZalmeDor.Tests ;;
  start) services; display
        dotnet build -v q -nologo src >/dev/null
        SETTINGS=${INTRASELL_SETTINGS:-$HOME/.config/IntraSell/settings.json}
        [ -f "$SETTINGS" ] || { mkdir -p "$(dirname "$SETTINGS")"; cp stubs/settings.example.json "$SETTINGS"; }
        cd src/bin/Debug/net48 && exec mono ZalmeDor.exe ;;
  *) sed -n '2,15p' "$0"; exit 1 ;;
esac
