#!/usr/bin/env bash
# Debian's OpenSSH server on 127.0.0.1 for the SSH tests (run as root by .ci/run): "start" or "stop".
# It admits one unprivileged user only, with a password made for this run, and that user's
# ForceCommand only appends the command it was sent to $dir/received: nothing sent is ever run.
set -euo pipefail
dir=/tmp/cloudadmin-sshtest
user=cloudadmin-sshtest
port=${SSH_TEST_PORT:-2222}
if [ "${1:-start}" = stop ]; then
  [ -f "$dir/sshd.pid" ] && kill "$(cat "$dir/sshd.pid")" || true
  exit 0
fi
mkdir -p "$dir" /run/sshd
id "$user" >/dev/null 2>&1 || useradd --no-create-home --home-dir "$dir" --shell /bin/sh "$user"
pwd=$(head -c 12 /dev/urandom | base64 | tr -d '/+=')
echo "$user:$pwd" | chpasswd
(umask 077; printf '%s\n' "$user" "$pwd" "$port" > "$dir/login")
: > "$dir/received"
chown "$user" "$dir/received"
[ -f "$dir/hostkey" ] || ssh-keygen -q -t ed25519 -N '' -f "$dir/hostkey"
cat > "$dir/sshd_config" <<EOF
ListenAddress 127.0.0.1:$port
HostKey $dir/hostkey
PidFile $dir/sshd.pid
AllowUsers $user
PermitRootLogin no
PasswordAuthentication yes
KbdInteractiveAuthentication no
PubkeyAuthentication no
DisableForwarding yes
PermitTTY no
ForceCommand printf '%s\n' "\$SSH_ORIGINAL_COMMAND" >> $dir/received
EOF
/usr/sbin/sshd -f "$dir/sshd_config"
