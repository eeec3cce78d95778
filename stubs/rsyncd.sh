#!/bin/bash
# Starts Debian's real rsync daemon, the stand-in for the rsync servers of WinSync's jobs, on
# 127.0.0.1 only:  rsyncd.sh <folder> <port> <user> <password> <module>=<path> ...
# It writes <folder>/rsyncd.conf and the secrets file <folder>/rsyncd.secrets (mode 600) and runs the
# daemon in the foreground, logging to <folder>/rsyncd.log. The client's matching password file is
# rsync/repo/<user>.pwd in WinSync's folder, holding <password>, mode 600 (user = the contract, or
# rsusername). Below port 873, set RSYNC_PORT=<port> for WinSync (see rsync/rsync.exe).
# Each module gets a folder named after the user, as a backup server keeps one for each contract:
# the remote backups create their folders below <module>/<contract>/.
# As root it chroots into each module (rsyncd's default): without chroot, Debian's rsync 3.5.0 sends
# no file of a --files-from pull (a restore) from a folder inside a module ("file has vanished").
set -e
dir=$1 port=$2 user=$3 pass=$4
shift 4
mkdir -p "$dir"
printf '%s:%s\n' "$user" "$pass" > "$dir/rsyncd.secrets"
chmod 600 "$dir/rsyncd.secrets"
{
  printf 'address = 127.0.0.1\nport = %s\nuse chroot = %s\nuid = %s\ngid = *\n' "$port" "$([ "$(id -u)" = 0 ] && echo yes || echo no)" "$(id -un)"
  for m in "$@"; do
    mkdir -p "${m#*=}/$user"
    printf '[%s]\n  path = %s\n  read only = no\n  auth users = %s\n  secrets file = %s\n' "${m%%=*}" "${m#*=}" "$user" "$dir/rsyncd.secrets"
  done
} > "$dir/rsyncd.conf"
exec rsync --daemon --no-detach --config="$dir/rsyncd.conf" --log-file="$dir/rsyncd.log"
