#!/usr/bin/env bash
# Starts the stand-ins for outside servers in the background on 127.0.0.1, each once, and waits
# until each answers.
set -e
cd "$(dirname "$0")/.."

answers() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
wait_for() { for _ in $(seq 60); do answers "$1" && return 0; sleep 1; done; echo "$2 did not start" >&2; return 1; }

# S3 (moto_server, kept in memory) on port 4568; the cloud API's records point into it, so they start
# anew with it.
if ! answers 4568; then
  rm -rf stubs/CloudApi/data
  setsid nohup moto_server -H 127.0.0.1 -p 4568 >/tmp/beldazo-s3.log 2>&1 &
  wait_for 4568 moto_server
fi

# Cloud web API stand-in (stubs/CloudApi) on port 5080, its data in stubs/CloudApi/data.
if ! answers 5080; then
  [ -f stubs/CloudApi/bin/Debug/net48/CloudApi.exe ] || dotnet build stubs/CloudApi/CloudApi.csproj -v q
  setsid nohup mono stubs/CloudApi/bin/Debug/net48/CloudApi.exe "$PWD/stubs/CloudApi/data" >/tmp/beldazo-cloudapi.log 2>&1 &
  wait_for 5080 "cloud API stand-in"
fi

# Sign-in WCF stand-in (stubs/BeldaZoLogin) on port 8733; users in stubs/BeldaZoLogin/data/users.txt.
if ! answers 8733; then
  dotnet build -v q -nologo -o stubs/BeldaZoLogin/bin/run stubs/BeldaZoLogin/BeldaZoLoginStub.csproj
  mkdir -p stubs/BeldaZoLogin/data
  setsid nohup mono stubs/BeldaZoLogin/bin/run/BeldaZoLoginStub.exe stubs/BeldaZoLogin/data/users.txt > stubs/BeldaZoLogin/bin/stand-in.log 2>&1 &
  wait_for 8733 "sign-in stand-in"
fi

# The updater stand-in (stubs/BeldaZoUpdate), where 001 starts c:/windows/syswow64/BeldaZoUpdate.exe
# (a 64-bit process) under Mono with MONO_IOMAP=all.
install -D stubs/BeldaZoUpdate/BeldaZoUpdate.sh /windows/syswow64/BeldaZoUpdate.exe
