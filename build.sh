#!/usr/bin/env bash
# One entry point: ./build.sh build | test | start [port]   (see README)
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$(pwd)
NUGET=${NUGET_PACKAGES:-$HOME/.nuget/packages}
export MONO_ENV_OPTIONS=${MONO_ENV_OPTIONS:-}

build() {
  # one build at a time on this machine (parallel sessions share obj/ folders)
  exec 9>/tmp/autoprov-build.lock; flock 9
  dotnet build Autoprov.slnx -nologo -v q -clp:ErrorsOnly
  site
  flock -u 9
}

# Assembles the site folder (git-ignored) that the host serves.
site() {
  :
}

# Starts MariaDB when it is not running and makes the database user the program and the tests use.
db() {
  if ! mysqladmin ping --silent 2>/dev/null; then
    (service mariadb start || (mysqld_safe >/dev/null 2>&1 &)) >/dev/null 2>&1 || true
    for i in $(seq 1 30); do mysqladmin ping --silent 2>/dev/null && break; sleep 1; done
  fi
  mysql -uroot <<SQL
CREATE USER IF NOT EXISTS 'autoprov'@'localhost' IDENTIFIED BY 'autoprov';
CREATE USER IF NOT EXISTS 'autoprov'@'127.0.0.1' IDENTIFIED BY 'autoprov';
GRANT ALL PRIVILEGES ON *.* TO 'autoprov'@'localhost';
GRANT ALL PRIVILEGES ON *.* TO 'autoprov'@'127.0.0.1';
FLUSH PRIVILEGES;
SQL
}

test() {
  build
  db
  mono "$NUGET/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/*/bin/Debug/*.Tests.dll -noshadow "$@" | tee /tmp/xunit.out
  local rc=${PIPESTATUS[0]}
  # closing line that CI reads
  awk '/^=== TEST EXECUTION SUMMARY ===/{f=1} f && /Total:/{for(i=1;i<=NF;i++){if($i=="Failed:")fl+=$(i+1); if($i=="Total:")t+=$(i+1)}} END{gsub(",","",t); print (t-fl) " passed, " fl+0 " failed"}' /tmp/xunit.out
  return $rc
}

start() {
  build
  db
  local port=${1:-8080}
  echo "open http://127.0.0.1:$port/editor/builder/login.aspx"
  cd site && exec mono bin/WebHost.exe . "http://127.0.0.1:$port/"
}

"${1:-build}" "${@:2}"
