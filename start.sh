#!/bin/sh
# Builds Jalmerel and starts it under Mono, in the French culture it is written for. The project
# templates that the code names C:\Wellevio\_detc\_res\ lie under the output folder, where
# MONO_IOMAP=all finds them.
set -e
cd "$(dirname "$0")"
dotnet build src -o build/app -v q --nologo
cd build/app
LANG=fr_FR.UTF-8 MONO_IOMAP=all exec mono Jalmerel.exe
