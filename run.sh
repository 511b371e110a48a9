#!/bin/sh
# Builds, starts and tests the site.
#   ./run.sh build   installs what is missing, builds everything and lays out the site in .site/
#   ./run.sh start   builds, starts MariaDB and serves the site at http://127.0.0.1:8080/ (keeps what the site wrote)
#   ./run.sh test    builds, starts MariaDB and the site on a fresh database, runs every part's tests
# DB_PORT, PORT and TEST_PORT (3307, 8080, 8081) let two checkouts run side by side.
set -e
ROOT=$(cd "$(dirname "$0")" && pwd)
SITE="$ROOT/.site"
DATA="$ROOT/.mariadb"
DB_PORT=${DB_PORT:-3307}
PORT=${PORT:-8080}
TEST_PORT=${TEST_PORT:-8081}
export DB_PORT
export MONO_IOMAP=all

install_deps() {
  if ! command -v mono >/dev/null || ! command -v mcs >/dev/null || ! command -v mariadbd >/dev/null; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-xsp4 mono-mcs mariadb-server >/dev/null
  fi
}

build() {
  install_deps
  for p in "$ROOT"/*/src/package.json; do
    [ -f "$p" ] && (cd "$(dirname "$p")" && npm ci --silent --no-audit --no-fund)
  done
  dotnet build "$ROOT/DNNModules.slnx" -c Release -nologo -v q -clp:ErrorsOnly
  # a start keeps what the running site wrote (uploads, licence file, mail, saved templates); a test begins afresh
  [ "$1" != fresh ] || rm -rf "$SITE"
  mkdir -p "$SITE"
  cp -ru "$ROOT/stubs/Site/." "$SITE/"
  sed -i "s/Port=[0-9]*;/Port=$DB_PORT;/" "$SITE/web.config"
  mkdir -p "$SITE/bin" "$SITE/DesktopModules"
  # Windows finds DesktopModules whatever its case; the parts also write it "desktopmodules", "DeskTopModules", "Desktopmodules"
  ln -sfn DesktopModules "$SITE/desktopmodules"
  ln -sfn DesktopModules "$SITE/DeskTopModules"
  ln -sfn DesktopModules "$SITE/Desktopmodules"
  for d in "$ROOT"/stubs/*/bin/Release "$ROOT"/*/src/bin/Release; do
    [ -d "$d" ] && cp -u "$d"/*.dll "$d"/*.exe "$SITE/bin/" 2>/dev/null || true
  done
  # each part's markup, resources, manifest, SQL and static files go to DesktopModules/<its folder>
  for src in "$ROOT"/*/src; do
    manifest=$(ls "$src"/*.dnn 2>/dev/null | head -1)
    [ -n "$manifest" ] || continue
    folder=$(sed -n 's:.*<foldername>\(.*\)</foldername>.*:\1:p' "$manifest" | head -1)
    (cd "$src" && find . -type f ! -name '*.cs' ! -name '*.vb' ! -name '*.csproj' ! -name '*.vbproj' \
        ! -name 'package*.json' ! -name .npmrc ! -path './bin/*' ! -path './obj/*' ! -path './node_modules/*' ! -path './Resources/JS/*' \
        -exec sh -c 'mkdir -p "$0/$(dirname "$1")" && cp -u "$1" "$0/$1"' "$SITE/DesktopModules/$folder" {} \;)
    # the parts also write their folder in lower case (001 also as DnnArticle)
    lower=$(echo "$folder" | tr 'A-Z' 'a-z')
    [ "$lower" = "$folder" ] || ln -sfn "$folder" "$SITE/DesktopModules/$lower"
    [ "$folder" != DNNArticle ] || ln -sfn DNNArticle "$SITE/DesktopModules/DnnArticle"
  done
}

db_start() {
  if [ ! -d "$DATA/mysql" ]; then
    mkdir -p "$DATA"
    mariadb-install-db --datadir="$DATA" --user=root --auth-root-authentication-method=normal >/dev/null
  fi
  if ! mariadb-admin --socket="$DATA/mysqld.sock" -uroot ping >/dev/null 2>&1; then
    # table names match whatever their case, as on SQL Server (the parts write them in several cases)
    mariadbd --datadir="$DATA" --socket="$DATA/mysqld.sock" --port=$DB_PORT --bind-address=127.0.0.1 \
      --user=root --pid-file="$DATA/mysqld.pid" --log-error="$DATA/error.log" --sql-mode="" --lower-case-table-names=1 >/dev/null 2>&1 &
    i=0
    until mariadb-admin --socket="$DATA/mysqld.sock" -uroot ping >/dev/null 2>&1; do
      i=$((i + 1)); [ $i -lt 60 ] || { cat "$DATA/error.log"; exit 1; }; sleep 1
    done
  fi
  mariadb --socket="$DATA/mysqld.sock" -uroot -e "$1
    CREATE DATABASE IF NOT EXISTS dnn CHARACTER SET utf8mb4;
    CREATE USER IF NOT EXISTS 'dnn'@'127.0.0.1' IDENTIFIED BY 'dnn';
    GRANT ALL ON dnn.* TO 'dnn'@'127.0.0.1';"
}

serve() {
  # the stand-ins the site serves itself (S3, social networks, PayPal, YouTube) are addressed at its own port
  sed -i "s#//127.0.0.1:[0-9]*/#//127.0.0.1:$1/#g" "$SITE/web.config"
  cd "$SITE" && exec mono bin/WebServer.exe "$SITE" "$1"
}

case "$1" in
  build) build ;;
  start) build; db_start ""; serve $PORT ;;
  test)
    build fresh
    db_start "DROP DATABASE IF EXISTS dnn;"
    (serve $TEST_PORT > "$ROOT/.site-test.log" 2>&1 &)
    trap 'pkill -f "bin/WebServer.exe $SITE $TEST_PORT"; mariadb-admin --socket="$DATA/mysqld.sock" -uroot shutdown' EXIT
    export SITE_URL=http://127.0.0.1:$TEST_PORT SITE_DIR="$SITE" DB_SOCKET="$DATA/mysqld.sock"
    i=0
    until curl -s -o /dev/null "$SITE_URL/Default.aspx"; do i=$((i + 1)); [ $i -lt 120 ] || exit 1; sleep 1; done
    runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
    passed=0; failed=0
    for t in "$ROOT"/*/tests/bin/Release/*.Tests.dll; do
      out=$(mono "$runner" "$t" -noshadow 2>&1) || true
      echo "$out"
      total=$(echo "$out" | sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\).*/\1 \2 \3/p' | tail -1)
      set -- $total
      if [ -z "$1" ]; then failed=$((failed + 1)); continue; fi
      passed=$((passed + $1 - $3)); failed=$((failed + $2 + $3))
    done
    echo "$passed passed, $failed failed"
    [ "$failed" -eq 0 ] ;;
  *) echo "usage: $0 build|start|test"; exit 2 ;;
esac
