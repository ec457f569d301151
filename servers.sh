# Sourced by tests/run.sh and start.sh (bash, from the repository root): readies what the program
# reaches on this machine and stops it when the calling script exits. The registry content the
# start reads, the local PostgreSQL standing in for SQL Server, the host programs (stubs/host) on
# PATH, the wininet stand-in (built here with gcc and libcurl), the FTP server and the
# connection-test stand-in on 127.0.0.1.
sh stubs/registry/seed-registry.sh
bash 001_APKit/db/db.sh init || exit 1
export ADODB_SERVER=127.0.0.1:${APKIT_PGPORT:-54320}
export PATH="$PWD/stubs/host:$PATH"
gcc -shared -fPIC -o stubs/wininet/libwininet.so stubs/wininet/wininet.c -lcurl || exit 1
export LD_LIBRARY_PATH="$PWD/stubs/wininet${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
/usr/bin/python3 001_APKit/ftp/ftpd.py & ftpd=$!
/usr/bin/python3 stubs/conntest/conntest.py & conntest=$!
trap 'kill $ftpd $conntest; bash 001_APKit/db/db.sh stop' EXIT
