#!/bin/bash
# Starts, or starts again, the stand-ins for BNeedsBackup's vendor on this machine (run as root):
# - vendor.example and www.vendor.example point here through /etc/hosts;
# - gst.zip is made from the files in gst/;
# - the vendor's FTP server: vsftpd, accepting the user and password that Form1.vb sends, with
#   Downloads/gst.zip in that user's home;
# - the vendor's web server: openssl s_server serving downloads/gst.zip over HTTPS with a
#   certificate for www.vendor.example that this machine trusts.
# With a folder as argument, it also puts the WinRAR stand-in (winrar.sh) where BNeedsBackup,
# run from that folder with MONO_IOMAP=all, looks for "C:\Program Files\WinRAR\WinRAR.exe".
set -e
here=$(cd "$(dirname "$0")" && pwd)
state=/tmp/vendor-stub
user=FTP_USERNAME_PLACEHOLDER
password=FTP_PASSWORD_PLACEHOLDER

grep -q ' www.vendor.example' /etc/hosts || echo '127.0.0.1 vendor.example www.vendor.example' >> /etc/hosts

pkill -x vsftpd || true
pkill -f 'openssl s_server -accept 443' || true
rm -rf "$state/ftp" "$state/www"
mkdir -p "$state/ftp/Downloads" "$state/www/downloads" /var/run/vsftpd/empty
(cd "$here/gst" && rm -f "$state/gst.zip" && zip -q "$state/gst.zip" *)
cp "$state/gst.zip" "$state/ftp/Downloads/gst.zip"
cp "$state/gst.zip" "$state/www/downloads/gst.zip"

id "$user" >/dev/null 2>&1 || useradd --badname -M -s /bin/sh "$user"
usermod -d "$state/ftp" "$user" 2>/dev/null || true
echo "$user:$password" | chpasswd
chown -R "$user" "$state/ftp"
cat > "$state/vsftpd.conf" <<CONF
listen=YES
listen_address=127.0.0.1
anonymous_enable=NO
local_enable=YES
pam_service_name=vsftpd
seccomp_sandbox=NO
isolate=NO
isolate_network=NO
secure_chroot_dir=/var/run/vsftpd/empty
pasv_enable=YES
pasv_min_port=40000
pasv_max_port=40100
CONF
vsftpd "$state/vsftpd.conf" &

if [ ! -f "$state/www.vendor.example.crt" ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj /CN=www.vendor.example \
    -addext subjectAltName=DNS:www.vendor.example \
    -keyout "$state/www.vendor.example.key" -out "$state/www.vendor.example.crt" 2>/dev/null
  cp "$state/www.vendor.example.crt" /usr/local/share/ca-certificates/www.vendor.example.crt
  update-ca-certificates >/dev/null 2>&1
fi
(cd "$state/www" && setsid openssl s_server -accept 443 -cert "$state/www.vendor.example.crt" \
  -key "$state/www.vendor.example.key" -WWW -quiet >/dev/null 2>&1 < /dev/null &)

for i in $(seq 50); do
  (exec 3<>/dev/tcp/127.0.0.1/21) 2>/dev/null && (exec 3<>/dev/tcp/127.0.0.1/443) 2>/dev/null && break
  sleep 0.1
done

if [ -n "$1" ]; then
  mkdir -p "$1/C:/Program Files/WinRAR"
  ln -sf "$here/winrar.sh" "$1/C:/Program Files/WinRAR/WinRAR.exe"
  ln -sf "$here/winrar.sh" "$1/C:\\Program Files\\WinRAR\\WinRAR.exe"
fi
