#!/usr/bin/env bash
# Builds, starts the system as run.sh does, runs both test projects against it and stops it.
set -u
top=$(cd "$(dirname "$0")" && pwd)
log=$(mktemp)
setsid "$top/run.sh" > "$log" 2>&1 &
host=$!
trap 'kill -- -$host 2>/dev/null; wait $host 2>/dev/null' EXIT
until curl -sf -o /dev/null "http://localhost/QuarilixQuestionnaire/Questionnaire.asmx/GetRootId?GroupsName=Car"; do
  if ! kill -0 $host 2>/dev/null; then cat "$log"; exit 1; fi
  sleep 1
done
dotnet test "$top/Enterprise.sln" --no-build
