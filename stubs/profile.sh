# Stand-in for the Windows profile that the privacy scan takes for granted, sourced by the
# README's start command: the TEMP and WINDIR folders, the Explorer keys RecentDocs and RunMRU
# in Mono's registry, and a non-empty IE cache (for stubs/wininet.c) whose first entry has a
# local file. Its folders are its own, since Clean deletes what the scan lists there.
root="${PROCLEANER_PROFILE:-$HOME/.procleaner-profile}"
export TEMP="$root/Temp" WINDIR="$root/Windows" WININET_CACHE="$root/Cache"
mkdir -p "$TEMP" "$WINDIR/Temp" "$WININET_CACHE"
explorer="$HOME/.mono/registry/CurrentUser/software/microsoft/windows/currentversion/explorer"
mkdir -p "$explorer/recentdocs" "$explorer/runmru"
if [ ! -s "$WININET_CACHE/index" ]; then
    echo "<html></html>" > "$WININET_CACHE/start.htm"
    printf 'http://localhost/start.htm\t%s\t%s\n' "$WININET_CACHE/start.htm" "$(date +%s)" > "$WININET_CACHE/index"
fi
