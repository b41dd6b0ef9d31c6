#!/usr/bin/env bash
# Starts SQLBakLite as a user would on this machine, with the stand-ins it needs: the SQL Server
# stand-in (stubs/sqlserver.py) on 127.0.0.1,14330 with a data folder of a few databases, the
# registry values of the product pointing at it (stubs/registry.sh), the mail server stand-in
# (stubs/smtpserver.py) on localhost:587 that keeps each mail in $SQLBAKLITE_HOME/mail/new, with its
# certificate trusted in a Mono store of its own, and the window under Xvfb when there is no display.
# Arguments, such as -B, go to the program.
set -eu
here=$(cd "$(dirname "$0")/.." && pwd)
run=${SQLBAKLITE_HOME:-$HOME/.sqlbaklite}
bin=$here/src/Dalrenix/bin/Debug/net48
dotnet build -nologo -v q "$here/src/Dalrenix" >/dev/null
mkdir -p "$run/data"
for db in master model msdb Lattice; do
  [ -f "$run/data/$db.mdf" ] || head -c 200000 /dev/urandom > "$run/data/$db.mdf"
done
trap 'kill $(jobs -p) 2>/dev/null' EXIT
/usr/bin/python3 "$here/stubs/sqlserver.py" --port 14330 --data "$run/data" --user sa --password Lattice.2026 >/dev/null &
/usr/bin/python3 "$here/stubs/smtpserver.py" --port 587 --mail "$run/mail" --cert "$run/smtp.crt" \
  --user avisos --password Lattice.2026 >/dev/null &
"$here/stubs/registry.sh" "127.0.0.1,14330" Lattice sa Lattice.2026
[ -f "$bin/CFG.XML" ] || echo '<Cfg><MailSMTP>localhost</MailSMTP><MailUsr>avisos</MailUsr><MailPsw>Lattice.2026</MailPsw></Cfg>' > "$bin/CFG.XML"
until (exec 3<>/dev/tcp/127.0.0.1/14330) 2>/dev/null; do sleep 0.2; done
until (exec 3<>/dev/tcp/localhost/587) 2>/dev/null; do sleep 0.2; done
export XDG_CONFIG_HOME=$run/config
cert-sync --user "$run/smtp.crt" >/dev/null
export MONO_EVENTLOG_TYPE=local:$run/eventlog
if [ -n "${DISPLAY:-}" ]; then mono "$bin/SQLBakLite.exe" "$@"; else xvfb-run -a mono "$bin/SQLBakLite.exe" "$@"; fi
