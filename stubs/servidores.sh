#!/usr/bin/env bash
# The real servers that some jobs talk to, on 127.0.0.1: an SSH server whose SFTP takes the product
# feed (ClsZalritix.GenerarArchivoMerchatCenter) for a local user, and an SMTP sink that keeps every
# mail it gets (FuncUtiles.EnviarMail) as a file of a Maildir folder. Installs them from Debian where
# they are missing and starts each one that is not answering yet; run it again at will.
#   SFTP_PORT (2222), SFTP_USER (erpsftp), SFTP_PASS (erpsftp): the SSH server and its user, whose
#   home folder receives the uploads.
#   SMTP_PORT (2525), SMTP_DIR (/tmp/erp-smtp): the sink and its Maildir (new mails in $SMTP_DIR/new).
set -euo pipefail
sftp_port="${SFTP_PORT:-2222}"
sftp_user="${SFTP_USER:-erpsftp}"
sftp_pass="${SFTP_PASS:-erpsftp}"
smtp_port="${SMTP_PORT:-2525}"
smtp_dir="${SMTP_DIR:-/tmp/erp-smtp}"

escucha() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }

faltan=()
[ -x /usr/sbin/sshd ] || faltan+=(openssh-server)
/usr/bin/python3 -c "import aiosmtpd" 2>/dev/null || faltan+=(python3-aiosmtpd)
if [ ${#faltan[@]} -gt 0 ]; then
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q "${faltan[@]}" >/dev/null
fi

# The SSH server: host keys, the local user with its password, sshd on the port.
ssh-keygen -A >/dev/null
id "$sftp_user" >/dev/null 2>&1 || useradd -m -s /bin/bash "$sftp_user"
echo "$sftp_user:$sftp_pass" | chpasswd
chmod 755 "$(getent passwd "$sftp_user" | cut -d: -f6)"
if ! escucha "$sftp_port"; then
    mkdir -p /run/sshd
    /usr/sbin/sshd -p "$sftp_port" -o ListenAddress=127.0.0.1 -o PasswordAuthentication=yes \
        -o PidFile="/run/sshd-erp-$sftp_port.pid"
fi

# The SMTP sink.
mkdir -p "$smtp_dir/tmp" "$smtp_dir/new" "$smtp_dir/cur"
if ! escucha "$smtp_port"; then
    nohup /usr/bin/python3 -m aiosmtpd -n -l "127.0.0.1:$smtp_port" -c aiosmtpd.handlers.Mailbox "$smtp_dir" \
        > "/tmp/erp-smtp-$smtp_port.log" 2>&1 &
fi

for _ in $(seq 40); do
    escucha "$sftp_port" && escucha "$smtp_port" && exit 0
    sleep 0.5
done
echo "the SSH server (port $sftp_port) or the SMTP sink (port $smtp_port) did not start" >&2
exit 1
