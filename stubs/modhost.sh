#!/usr/bin/env bash
# Stand-in for MMM's mod host: Debian's openssh-server on 127.0.0.1 port 22 as sftp.modhost.example, with the account
# that Form1 names and a small sample mod pack under /home/modsync/Files/, laid as Form1 reads it. It builds MMM and the
# Fabric installer's stand-in (stubs/fabric) and serves both. Needs root; run again, it lays the sample pack anew.
set -e
cd "$(dirname "$0")/.."
dotnet build -v q src
dotnet build -v q stubs/fabric

id modsync >/dev/null 2>&1 || useradd -m modsync
echo 'modsync:YOUR_SFTP_PASSWORD' | chpasswd
grep -q ' sftp.modhost.example$' /etc/hosts || echo '127.0.0.1 sftp.modhost.example' >> /etc/hosts

F=/home/modsync/Files
rm -rf $F
mkdir -p $F/mods/inf $F/config/sodium $F/shaderpacks $F/manager $F/installer
printf 1.0 > $F/mods/inf/ModVerServer
printf 'fabric-api.jar\nsodium.jar\n' > $F/mods/inf/mods.txt
echo 'sample mod: fabric-api' > $F/mods/fabric-api.jar
echo 'sample mod: sodium' > $F/mods/sodium.jar
echo 'fov = 70' > $F/config/options.txt
echo '{ "quality": "fast" }' > $F/config/sodium/options.json
echo 'sample shader pack' > $F/shaderpacks/plain.zip
printf 1.0 > $F/manager/AppVer
cp src/bin/Debug/net48/MMM.exe src/bin/Debug/net48/Renci.SshNet.dll $F/manager/
cp stubs/fabric/bin/Debug/net48/fabric.exe $F/installer/
chown -R modsync: $F

R=/run/modhost
if ! { [ -f $R/sshd.pid ] && kill -0 "$(cat $R/sshd.pid)" 2>/dev/null; }; then
    mkdir -p $R /run/sshd
    [ -f $R/key ] || ssh-keygen -q -t ed25519 -N '' -f $R/key
    printf '%s\n' 'ListenAddress 127.0.0.1' 'Port 22' "HostKey $R/key" 'PasswordAuthentication yes' 'UsePAM no' \
        'Subsystem sftp internal-sftp' "PidFile $R/sshd.pid" > $R/sshd_config
    /usr/sbin/sshd -f $R/sshd_config
fi
