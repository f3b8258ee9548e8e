#!/bin/bash
# Starts the film site stand-in (stubs/ImdbSite) on a port, runs the Writer stand-in (stubs/WriterHost)
# with http_proxy pointing at it, and stops the site when the program closes.
#   stubs/run.sh                   the plug-in in the Writer stand-in (needs a display: xvfb-run -a ...)
#   stubs/run.sh example [TITLE]   the library's console example instead
# IMDB_SITE_PORT sets the port (default 8642).
set -e
cd "$(dirname "$0")/.."
port="${IMDB_SITE_PORT:-8642}"
dotnet build -nologo -v q -clp:NoSummary stubs/ImdbSite/ImdbSite.csproj >&2
if [ "$1" = example ]; then
  shift
  project=001_ImdbServices/example/Example.vbproj program=001_ImdbServices/example/bin/Debug/net48/Example.exe
else
  project=stubs/WriterHost/WriterHost.csproj program=stubs/WriterHost/bin/Debug/net48/WriterHost.exe
fi
dotnet build -nologo -v q -clp:NoSummary "$project" >&2
mono stubs/ImdbSite/bin/Debug/net48/ImdbSite.exe "$port" >&2 &
site=$!
trap 'kill $site 2>/dev/null' EXIT
sleep 1
http_proxy="http://127.0.0.1:$port" mono "$program" "$@"
