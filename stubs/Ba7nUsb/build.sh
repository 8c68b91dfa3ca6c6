#!/bin/sh
# Builds the BA-7N stand-in library (see ba7nusb.c).
cd "$(dirname "$0")" && gcc -shared -fPIC -O2 -Wall -o libDLL_Ba7nUsb.so ba7nusb.c
