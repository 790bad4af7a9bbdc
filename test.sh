#!/bin/bash
# Installs what the program needs, builds it, starts it on the tests' own data, runs the tests
# and stops it again.
set -e
cd "$(dirname "$0")"
trap './start.sh stop' EXIT
./start.sh tests/data.sql
dotnet test tests
