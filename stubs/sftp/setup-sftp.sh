#!/bin/bash
# Sets up Debian's OpenSSH server as the SFTP server of VehicleStats on 127.0.0.1:2222 (own config, not the system sshd).
# User vehiclestats / vehiclestats, sftp only, chrooted to $ROOT; the remote "/<DownloadDir>" is $ROOT/<DownloadDir>.
# Idempotent; run as root. Stop it with: kill "$(cat /run/vehiclestats-sftp.pid)"
set -euo pipefail
HERE="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
INI="$HERE/../../src/Init.ini"
CONF_DIR=/etc/vehiclestats-sftp
CONF="$CONF_DIR/sshd_config"
ROOT=/srv/vehiclestats-sftp
PORT=2222
SFTP_USER=vehiclestats
SFTP_PASS=vehiclestats

DL="$(sed -n 's/^[[:space:]]*DownloadDir[[:space:]]*=[[:space:]]*//p' "$INI" 2>/dev/null | head -n1 | tr -d '\r' | sed 's/[[:space:]]*$//; s#^/*##; s#/*$##')"
DL="${DL:-Downloads}"

command -v /usr/sbin/sshd >/dev/null || { echo "openssh-server is not installed" >&2; exit 1; }

# User (no shell, no home of its own) with the fixed password.
if ! id "$SFTP_USER" >/dev/null 2>&1; then
  useradd --system --no-create-home --home-dir "$ROOT" --shell /usr/sbin/nologin "$SFTP_USER"
fi
echo "$SFTP_USER:$SFTP_PASS" | chpasswd

# Chroot: root-owned, not writable by others; the download folder inside belongs to the user.
install -d -o root -g root -m 755 "$ROOT"
install -d -o "$SFTP_USER" -m 755 "$ROOT/$DL"
chown "$SFTP_USER" "$ROOT/$DL"

# Own host key (the stand-in's, whose fingerprint is the setting SftpHostKeyFingerprint) and config.
install -d -m 755 "$CONF_DIR"
install -m 600 "$HERE/ssh_host_ed25519_key" "$CONF_DIR/ssh_host_ed25519_key"
cat > "$CONF" <<CONF
Port $PORT
ListenAddress 127.0.0.1
HostKey $CONF_DIR/ssh_host_ed25519_key
PidFile /run/vehiclestats-sftp.pid
UsePAM no
PermitRootLogin no
AllowUsers $SFTP_USER
PasswordAuthentication yes
KbdInteractiveAuthentication no
PubkeyAuthentication no
AllowTcpForwarding no
X11Forwarding no
PermitTunnel no
Subsystem sftp internal-sftp
ChrootDirectory $ROOT
ForceCommand internal-sftp
CONF
mkdir -p /run/sshd
/usr/sbin/sshd -t -f "$CONF"

if ss -Hltn "sport = :$PORT" | grep -q .; then
  echo "SFTP: something already listens on 127.0.0.1:$PORT; left as it is"
else
  /usr/sbin/sshd -f "$CONF" -E /var/log/vehiclestats-sftp.log   # detaches by itself
  for _ in $(seq 1 50); do ss -Hltn "sport = :$PORT" | grep -q . && break; sleep 0.1; done
  ss -Hltn "sport = :$PORT" | grep -q . || { echo "sshd did not start, see /var/log/vehiclestats-sftp.log" >&2; exit 1; }
  echo "SFTP: sshd started on 127.0.0.1:$PORT (pid $(cat /run/vehiclestats-sftp.pid))"
fi
echo "SFTP: remote /$DL -> $ROOT/$DL"
