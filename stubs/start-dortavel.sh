#!/usr/bin/env bash
# Starts the exam client as an examinee sits down, with the stand-ins it needs: installs the
# DortaVelService stand-in where DortaVel.ini's ExamServicePath says (/opt/CSF/DortaVelService/),
# starts the exam server stand-in on 127.0.0.1:8080 with a copy of its sample data dated today
# (/tmp/examdata; store: /tmp/examstore), unless one is running,
# then DORTAVEL from its build folder; once DORTAVEL has written the service's settings, the
# service is started through the sc.exe stand-in; what the client opens is recorded by the opener
# stand-in in /tmp/opened.log. Run after `dotnet build ExamSystem.sln`.
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
mkdir -p /opt/CSF/DortaVelService
cp "$root"/stubs/DortaVelService/bin/Debug/net48/DortaVelService.exe* /opt/CSF/DortaVelService/
if ! pgrep -f "ExamServer.exe" >/dev/null; then
  # The server gets a copy of its sample data in which the sample exam day is today.
  rm -rf /tmp/examdata && cp -r "$root/stubs/ExamServer/bin/Debug/net48/data" /tmp/examdata
  sed -i "s/\"EXAMDATE\": \"20261215\"/\"EXAMDATE\": \"$(date +%Y%m%d)\"/" /tmp/examdata/roster.json
  (mono "$root/stubs/ExamServer/bin/Debug/net48/ExamServer.exe" --data /tmp/examdata --store /tmp/examstore > /tmp/examserver.log 2>&1 &)
fi
cd "$root/002_DORTAVEL/src/bin/Debug/net48"
# Documents, folders and links the client opens go to the opener stand-in (recorded in /tmp/opened.log).
export PATH="$PWD/opener:$PATH"
(sleep 8; mono sc.exe query DortaVelService | grep -q RUNNING || mono sc.exe start DortaVelService) &
MONO_IOMAP=all exec mono DORTAVEL.exe
