#!/bin/bash
# Installs on a new Debian machine what the build, the tests and the start need: Mono with
# Windows Forms and Visual Basic's runtime, Xvfb for a display, socat and gcc for the tool
# stand-in's pseudo-terminal, CUPS with the cups-pdf printer, poppler-utils to read prints back,
# and the DejaVu fonts the PDF export embeds. The .NET SDK (dotnet) is expected on PATH.
set -e
sudo=""
[ "$(id -u)" -eq 0 ] || sudo=sudo
packages="mono-complete xvfb x11-utils socat gcc libc6-dev cups cups-client printer-driver-cups-pdf poppler-utils fonts-dejavu-core"
if ! dpkg -s $packages >/dev/null 2>&1; then
    $sudo apt-get update
    DEBIAN_FRONTEND=noninteractive $sudo apt-get install -y --no-install-recommends $packages
fi
command -v dotnet >/dev/null || { echo "dotnet (the .NET SDK) is needed on PATH" >&2; exit 1; }
