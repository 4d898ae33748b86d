#!/usr/bin/env bash
# Starts the program (019_RevenueManager, REVZOptimize.exe) under Mono on this machine:
#   ./start.sh [program arguments]          build if needed, start the stand-ins, run the program
#   ./start.sh add-practice NAME PMSID      add a practice to the CM database list (after a first start);
#                                           its practice database is the catalog PMSID of the SQL
#                                           Server stand-in
#   ./start.sh set-password NAME USER PASS [ROLES]  set a CM user's password in that practice's CM
#                                           database (after the practice was chosen once), and with
#                                           ROLES (comma-separated) the user's roles
#   ./start.sh set-pms-password CATALOG PASS  set the PMS system user's password in a practice
#                                           database of the SQL Server stand-in
# Data live under $RM_HOME (default ~/.revenue-manager): cmdata/ (the CM root data folder),
# practices/<PMSID>/ (each practice's CM folder), sqlserver/ (the practice databases of the SQL
# Server stand-in). Settings go to Mono's registry, HKCU\BriraVio\CMCM.
set -euo pipefail
cd "$(dirname "$0")"
root=$(pwd)
home=${RM_HOME:-$HOME/.revenue-manager}
bin="$root/019_RevenueManager/src/bin/Release/net48"
sqlport=${RM_SQL_PORT:-14330}
regport=${RM_REG_PORT:-14331}
cmdata="$home/cmdata/"
export MONO_IOMAP=all DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1

# The CM database list and a practice's CM database are SQLite files of the Advantage stand-in.
listdb() { ls "$cmdata"*advantage.sqlite 2>/dev/null | head -1; }

# The stand-ins: SQL Server (practice databases) and the registration service.
pids=()
up() { (echo > "/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
standins() {
  mkdir -p "$home/sqlserver"
  if ! up "$sqlport"; then
    mono stubs/SqlServer/bin/Release/net48/SqlServer.exe "$sqlport" "$home/sqlserver" > "$home/sqlserver.log" 2>&1 & pids+=($!)
  fi
  if ! up "$regport"; then
    mono stubs/RegistrationServer/bin/Release/net48/RegistrationServer.exe "$regport" > "$home/registration.log" 2>&1 & pids+=($!)
  fi
  trap '[ ${#pids[@]} -eq 0 ] || kill "${pids[@]}" 2>/dev/null' EXIT
  for i in $(seq 50); do up "$sqlport" && up "$regport" && break; sleep 0.1; done
}

case "${1:-}" in
  add-practice)
    [ $# -eq 3 ] || { echo "usage: $0 add-practice NAME PMSID"; exit 2; }
    db=$(listdb); [ -n "$db" ] || { echo "Start the program once first: it makes the CM database list."; exit 1; }
    folder="$home/practices/$3/"; mkdir -p "$folder"; : > "$folder/cm4.mdb"
    python3 - "$db" "$2" "$3" "$folder" "127.0.0.1,$sqlport" <<'PY'
import sqlite3, sys, uuid
db, name, pmsid, folder, server = sys.argv[1:]
c = sqlite3.connect(db)
c.execute("INSERT INTO Practices (Practice_Code, Practice_Name, PM_System_ID, CM_Datapath, PM_ServerName, PM_Password) VALUES (?, ?, ?, ?, ?, 'pw')",
          (str(uuid.uuid4()), name, pmsid, folder, server))
c.commit()
print("Practice", name, "added; its CM folder is", folder)
PY
    exit ;;
  set-password)
    [ $# -eq 4 ] || [ $# -eq 5 ] || { echo "usage: $0 set-password PRACTICE USER PASSWORD [ROLES]"; exit 2; }
    db=$(listdb); [ -n "$db" ] || { echo "Start the program once first."; exit 1; }
    python3 - "$db" "$2" "$3" "$4" ${5+"$5"} <<'PY'
import glob, hashlib, sqlite3, sys
db, name, user, password = sys.argv[1:5]
roles = sys.argv[5] if len(sys.argv) > 5 else None
row = sqlite3.connect(db).execute("SELECT CM_Datapath FROM Practices WHERE Practice_Name = ?", (name,)).fetchone()
if row is None:
    sys.exit("No practice " + name)
files = glob.glob(row[0].rstrip("/\\") + "/*advantage.sqlite")
try:
    c = sqlite3.connect(files[0])
    n = c.execute("UPDATE CMUsers SET Password = ?, Roles = IFNULL(?, Roles) WHERE UserName = ?",
                  (hashlib.sha512(password.encode("utf-8")).hexdigest(), roles, user)).rowcount
except (IndexError, sqlite3.OperationalError):
    sys.exit("Choose the practice in the program once first: that makes its CM database.")
if n == 0:
    c.execute("INSERT INTO CMUsers (UserName, Password, Roles) VALUES (?, ?, ?)",
              (user, hashlib.sha512(password.encode("utf-8")).hexdigest(), roles or ""))
c.commit()
print("Password of", user, "set in", name, "" if roles is None else "with the roles " + roles)
PY
    exit ;;
  set-pms-password)
    # 005's Login compares a PMS user's password with WelnenixSystem.WelnenixUserPwd, read through
    # CLibrary.DecryptForWelnenixDatabase (018's WelnenixDecrypt) less its first character; this
    # stores " " + PASS encoded the way that decoder reads it.
    [ $# -eq 3 ] || { echo "usage: $0 set-pms-password CATALOG PASSWORD"; exit 2; }
    standins
    cat > "$home/pmspassword.cs" <<EOF
var text = System.Text.Encoding.ASCII.GetBytes(" " + "$3");
int n = text.Length, half = (n - n % 2) / 2, diff = n - half;
System.Array.Reverse(text, 0, half); System.Array.Reverse(text, diff, half);
var stored = new byte[n]; long k = 17; byte key = (byte)(89 ^ (byte)n);
for (long i = 1; ; i++) {
  long at = i % 2 != 0 ? half + (i - 1) / 2 : half - i / 2;
  if (i % 2 != 0 && at >= n) continue;
  if (at < 0) break;
  stored[at] = (byte)(text[at] ^ key);
  k = k + 17 + key;
  key = (byte)((byte)(k + key + stored[at] + text[at]) % 223);
}
using (var cn = new System.Data.SqlClient.SqlConnection("Data Source=127.0.0.1,$sqlport;Initial Catalog=$2;User ID=sa;Password=pw")) {
  cn.Open();
  new System.Data.SqlClient.SqlCommand("DELETE FROM WelnenixSystem", cn).ExecuteNonQuery();
  var cmd = new System.Data.SqlClient.SqlCommand("INSERT INTO WelnenixSystem (WelnenixUserPwd) VALUES (@p)", cn);
  cmd.Parameters.AddWithValue("@p", stored);
  cmd.ExecuteNonQuery();
}
Console.WriteLine("PMS password set in $2");
EOF
    csharp -r:System.Data.dll "$home/pmspassword.cs"
    exit ;;
esac

# Build when the program is missing or a source file is newer than it.
if [ ! -f "$bin/REVZOptimize.exe" ] || [ -n "$(find . -path ./tests -prune -o \( -name '*.cs' -o -name '*.vb' -o -name '*proj' \) -newer "$bin/REVZOptimize.exe" -print -quit)" ]; then
  for p in 019_RevenueManager/src/RevenueManager.csproj stubs/SqlServer/SqlServer.csproj stubs/RegistrationServer/RegistrationServer.csproj; do
    dotnet build "$p" -c Release -v q -nologo | grep -E " error |rror\(s\)" || true
  done
  [ -f "$bin/REVZOptimize.exe" ] || { echo "build failed"; exit 1; }
fi

mkdir -p "$home/sqlserver" "$cmdata" "$home/practices"
# Settings: Mono keeps HKEY_CURRENT_USER under ~/.mono/registry.
cat > "$home/settings.cs" <<EOF
var k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("BriraVio\\\\CMCM");
k.SetValue("RootDataPath", "$cmdata");
k.SetValue("ProgramFolder", "$bin");
k.SetValue("PMS", "LORVOMEX");
k.SetValue("PMSwriteVersion", "LY14");
k.SetValue("RegistrationUrl", "http://127.0.0.1:$regport/");
k.Close();
EOF
csharp "$home/settings.cs"

standins

cd "$bin"
mono REVZOptimize.exe "$@"
