#!/usr/bin/env bash
# Starts each stand-in for an outside server in the background on 127.0.0.1, once, and waits until it answers.
set -e
cd "$(dirname "$0")/.."

answers() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }

# Sign-in WCF stand-in (stubs/BeldaZoLogin) on 127.0.0.1:8733; users in stubs/BeldaZoLogin/data/users.txt
if ! answers 8733; then
  dotnet build -v q -nologo -o stubs/BeldaZoLogin/bin/run stubs/BeldaZoLogin/BeldaZoLoginStub.csproj
  mkdir -p stubs/BeldaZoLogin/data
  nohup mono stubs/BeldaZoLogin/bin/run/BeldaZoLoginStub.exe stubs/BeldaZoLogin/data/users.txt > stubs/BeldaZoLogin/bin/stand-in.log 2>&1 &
  for i in $(seq 100); do answers 8733 && break; sleep 0.2; done
  answers 8733
fi
