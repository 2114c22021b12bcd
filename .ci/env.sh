# Sourced by the test and start commands: the display, Mono's path mapping and the stand-ins.
export MONO_IOMAP=all
# The program is written for German workstations (dates such as 15.12.2026 in file names).
export LANG=de_DE.UTF-8 DOTNET_CLI_UI_LANGUAGE=en
if [ -z "${DISPLAY:-}" ]; then
  export DISPLAY=:99
  if ! xwininfo -root >/dev/null 2>&1; then
    (Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 &)
    for i in $(seq 1 50); do xwininfo -root >/dev/null 2>&1 && break; sleep 0.2; done
  fi
fi
# The kernel32 profile functions for Mono (stubs/kernel32), built once.
ROOT_DIR=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
if [ ! -f "$ROOT_DIR/stubs/kernel32/bin/libkernel32.so" ] || [ "$ROOT_DIR/stubs/kernel32/kernel32.c" -nt "$ROOT_DIR/stubs/kernel32/bin/libkernel32.so" ]; then
  mkdir -p "$ROOT_DIR/stubs/kernel32/bin"
  gcc -shared -fPIC -O2 -o "$ROOT_DIR/stubs/kernel32/bin/libkernel32.so" "$ROOT_DIR/stubs/kernel32/kernel32.c"
fi
export LD_LIBRARY_PATH="$ROOT_DIR/stubs/kernel32/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
# Windows programs the code starts by name (regsvr32.exe, rundll32.exe, ...) and the shell
# handler that runs the .bat files it writes.
export PATH="$ROOT_DIR/stubs/bin:$PATH"
# PostgreSQL for the SQL Server stand-in (stubs/sql-server), with a login for this user.
if ! pg_lsclusters -h 2>/dev/null | grep -q online; then
  pg_lsclusters -h | head -n1 | while read -r version cluster rest; do pg_ctlcluster "$version" "$cluster" start; done
fi
runuser -u postgres -- psql -tAc "select 1 from pg_roles where rolname = '$(id -un)'" | grep -q 1 || \
  runuser -u postgres -- createuser --superuser "$(id -un)"
# No autovacuum: its worker processes come and go, and the program's process scan reads the
# name of each process it lists.
[ "$(psql -d postgres -tAc 'show autovacuum')" = off ] || \
  { psql -d postgres -qc 'alter system set autovacuum = off' && psql -d postgres -qtAc 'select pg_reload_conf()' >/dev/null; }
