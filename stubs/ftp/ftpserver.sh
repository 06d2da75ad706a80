#!/bin/bash
# Starts or stops the FTP server that the FTP tests use: Debian's inetutils-ftpd, started for
# each connection by ucspi-tcp's tcpserver, bound to 127.0.0.1 only. It serves a local test
# account, made here when missing. Source it and call ftp_start / ftp_stop (the FTP_* variables
# stay exported for the tests), or run it with start or stop.
export FTP_HOST=127.0.0.1 FTP_PORT=${FTP_PORT:-2121}
export FTP_USER=${FTP_USER:-lanveftp} FTP_PASSWORD=${FTP_PASSWORD:-lanveRix-ftp-test}
FTP_PIDFILE=/tmp/lanveRix-ftpd.pid

ftp_start() {
    ftp_stop
    id "$FTP_USER" >/dev/null 2>&1 || useradd -m -s /bin/bash "$FTP_USER"
    echo "$FTP_USER:$FTP_PASSWORD" | chpasswd
    tcpserver -q -R -H -l localhost 127.0.0.1 "$FTP_PORT" /usr/sbin/ftpd -a default </dev/null >/dev/null 2>&1 &
    echo $! > "$FTP_PIDFILE"
    for _ in $(seq 50); do
        (exec 3<>/dev/tcp/127.0.0.1/"$FTP_PORT") 2>/dev/null && return 0
        sleep 0.1
    done
    echo "the FTP server did not start on 127.0.0.1:$FTP_PORT" >&2
    return 1
}

ftp_stop() {
    [ -f "$FTP_PIDFILE" ] && kill "$(cat "$FTP_PIDFILE")" 2>/dev/null
    rm -f "$FTP_PIDFILE"
    return 0
}

case "$1" in
    start) ftp_start ;;
    stop) ftp_stop ;;
esac
