# Sourced by test.sh and start.sh: installs what is missing, starts MariaDB on 127.0.0.1:3306 and,
# when no display answers, Xvfb.
set -e
ROOT=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
PKGS="mono-devel libmono-system-windows-forms4.0-cil libmono-system-xml-linq4.0-cil libmono-i18n-cjk4.0-cil
 libmono-i18n4.0-all libgdiplus locales xvfb xauth x11-utils fonts-ipafont-gothic mariadb-server mariadb-client cups printer-driver-cups-pdf"
missing=$(for p in $PKGS; do dpkg -s "$p" >/dev/null 2>&1 || echo "$p"; done)
if [ -n "$missing" ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing >/dev/null
fi

DBDIR=${H0318MH_DBDIR:-$HOME/.h0318mh/mariadb}
SOCK=$DBDIR/mysqld.sock
DB="mariadb -uroot -S $SOCK"
if ! $DB -e 'select 1' >/dev/null 2>&1; then
  if [ ! -d "$DBDIR/mysql" ]; then
    mkdir -p "$DBDIR"
    mariadb-install-db --user=root --datadir="$DBDIR" --auth-root-authentication-method=normal >/dev/null
  fi
  (mariadbd --user=root --datadir="$DBDIR" --socket="$SOCK" --port=3306 --bind-address=127.0.0.1 \
     --log-error="$DBDIR/error.log" >/dev/null 2>&1 &)
  for i in $(seq 60); do $DB -e 'select 1' >/dev/null 2>&1 && break; sleep 1; done
fi

# A display that answers: DISPLAY when it does, else the Xvfb started before, else a new Xvfb.
XFILE=$HOME/.h0318mh/display
if [ -z "$DISPLAY" ] || ! timeout 5 xdpyinfo >/dev/null 2>&1; then
  export DISPLAY=:$(cat "$XFILE" 2>/dev/null)
  if ! timeout 5 xdpyinfo >/dev/null 2>&1; then
    mkdir -p "${XFILE%/*}"; : >"$XFILE"
    (Xvfb -displayfd 3 -screen 0 1280x1024x24 -nolisten tcp 3>"$XFILE" >"$XFILE.log" 2>&1 &)
    for i in $(seq 30); do [ -s "$XFILE" ] && break; sleep 1; done
    export DISPLAY=:$(cat "$XFILE")
    xdpyinfo >/dev/null || { cat "$XFILE.log" >&2; exit 1; }
  fi
fi
export MONO_IOMAP=all
# The locale of the Japanese machines the program is written for (Mono takes its culture from LC_ALL, else LANG).
locale -a | grep -qx ja_JP.utf8 || localedef -i ja_JP -f UTF-8 ja_JP.UTF-8
unset LC_ALL; export LANG=ja_JP.UTF-8

# A printer to print on (cups-pdf): the preview's F9 prints through a PrintDialog.
if ! lpstat -p PDF >/dev/null 2>&1; then
  pgrep -x cupsd >/dev/null || { cupsd; sleep 2; }
  lpadmin -p PDF -v cups-pdf:/ -E -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd
fi

load_db() { $DB --default-character-set=utf8mb4 < "$ROOT/db/H0318MH.sql"; }
