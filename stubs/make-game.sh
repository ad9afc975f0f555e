#!/usr/bin/env bash
# Stand-in game: the game's own files can't be had here. Lays out DIR/game.exe, zero-filled and long
# enough for every offset that LoadArmData and SaveAll touch, and DIR/data/ArmsImage.pbm, a blank
# (white) 256x16 BMP of 24 bits a pixel. Usage: bash stubs/make-game.sh DIR
set -e
mkdir -p "$1/data"
head -c $((0x9366C + 4 * 46)) /dev/zero >"$1/game.exe"
{
  printf 'BM\066\060\0\0\0\0\0\0\066\0\0\0\050\0\0\0\0\001\0\0\020\0\0\0\001\0\030\0\0\0\0\0\0\060\0\0'
  head -c 16 /dev/zero
  head -c 12288 /dev/zero | tr '\0' '\377'
} >"$1/data/ArmsImage.pbm"
