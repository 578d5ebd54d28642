#!/bin/bash
# Stops the stand-ins started by stubs/start.sh.
for f in /tmp/minetra/sqlserver.pid /tmp/minetra/services.pid; do [ -f $f ] && kill $(cat $f) 2>/dev/null; rm -f $f; done
exit 0
