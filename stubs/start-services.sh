#!/usr/bin/env bash
# Starts on this machine the stand-ins that the program and its tests need (README, "Stand-ins").
set -euo pipefail
cd "$(dirname "$0")/.."
