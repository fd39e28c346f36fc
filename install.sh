#!/bin/bash
# Installs the Debian packages that building, serving and testing the page need.
set -e
apt-get update
DEBIAN_FRONTEND=noninteractive apt-get install -y mono-devel mono-fastcgi-server4 nginx-light postgresql curl
