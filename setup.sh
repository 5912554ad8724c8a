#!/usr/bin/env bash
# Installs from Debian's packages what the programs, the tests and the start need
# (the .NET SDK comes with the machine).
set -e
SUDO=""
[ "$(id -u)" = 0 ] || SUDO=sudo
$SUDO apt-get update
DEBIAN_FRONTEND=noninteractive $SUDO apt-get install -y mono-complete xvfb xauth openbox fonts-ipafont-gothic sqlite3
