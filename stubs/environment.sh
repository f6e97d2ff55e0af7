# Sourced by tests/run.sh and start.sh: what the program needs around it here. A display (Xvfb
# on :99 unless DISPLAY is set), Mono's backslash paths, the shim that lets Mono's SerialPort
# open a pseudo-terminal, and CUPS with the cups-pdf printer PDF as the default printer (its
# output lands in ~/PDF).
here=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
if [ -z "$DISPLAY" ]; then
    export DISPLAY=:99
    xdpyinfo >/dev/null 2>&1 || { Xvfb :99 -screen 0 1600x900x24 >/dev/null 2>&1 & sleep 2; }
fi
export MONO_IOMAP=all
gcc -shared -fPIC -O2 -o "$here/ptyshim.so" "$here/ptyshim.c" -ldl || return 1
export LD_PRELOAD="$here/ptyshim.so"
if ! lpstat -r 2>/dev/null | grep -q "is running"; then
    /usr/sbin/cupsd
    sleep 2
fi
lpstat -v PDF >/dev/null 2>&1 || lpadmin -p PDF -v cups-pdf:/ -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd 2>/dev/null
lpadmin -d PDF
