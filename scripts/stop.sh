#!/usr/bin/env bash
# Stops the site that scripts/start.sh started: scripts/stop.sh [HTTP_PORT] (default HTTP_PORT or 8080).
exec "$(dirname "$0")/start.sh" stop "$@"
