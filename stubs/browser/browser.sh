#!/bin/sh
# Stand-in for the default browser and default programs (Windows' shell "open", which Process.Start of a URL,
# .pdf or .bat asks for and Mono lacks): a page or file opens in Debian's chromium with a new profile, in a
# window on the display (DISPLAY), headless where there is none; a .bat runs its `iisexpress` line with the
# IIS Express stand-in (iisexpress.exe, stubs/webhost).
# Either lives while the program that opened it does.
p=$PPID d=$(mktemp -d)
(while kill -0 $p && kill -0 $$; do sleep 1; done 2>/dev/null; kill $$ 2>/dev/null; sleep 1; rm -rf "$d") &
case "$1" in
*.bat) exec mono "${0%/*}/iisexpress.exe" $(sed -n 's/^iisexpress //p' "$(printf %s "$1" | tr '\\' /)") ;;
http*) f=$1 ;;
*) f=$(printf %s "$1" | tr '\\' /) ;;
esac
exec chromium $([ "$DISPLAY" ] || echo --headless) --no-sandbox --disable-gpu --disable-quic --no-first-run --disable-background-networking \
  --disable-component-update --disable-sync --user-data-dir="$d" "$f" >/dev/null 2>&1
