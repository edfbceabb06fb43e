#!/usr/bin/env bash
# Stand-in for the Windows desktop settings: puts values.xml (CaptionFont and StatusFont of
# HKCU\Control Panel\Desktop\WindowMetrics, which GarbeVik's CheckFont reads) into Mono's registry.
# Run by tests/run.sh, .ci/run and before starting the program.
set -e
dir=~/.mono/registry/CurrentUser/"control panel/desktop/windowmetrics"
mkdir -p "$dir"
cp "$(dirname "$0")/values.xml" "$dir/values.xml"
