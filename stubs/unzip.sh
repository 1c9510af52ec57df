#!/bin/sh
# Stand-in for bin\unzip.exe, the Windows unzip that ships beside the program: hands on to Debian's
# unzip, with the Windows backslashes of its arguments turned into /.
for argument in "$@"; do
    shift
    set -- "$@" "$(printf '%s' "$argument" | tr '\\' /)"
done
exec unzip "$@"
