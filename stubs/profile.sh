# Stand-in for the Windows profile, sourced by the README's start command: the TEMP and WINDIR
# folders that the program takes for granted, the Explorer keys RecentDocs and RunMRU in Mono's
# registry as Windows has them, and, so that a fresh profile has something to show, one entry
# in an empty IE cache (for stubs/wininet.c) and one file in an empty Startup folder (the one
# stubs/Environment.vb answers). The TEMP, WINDIR and cache folders are its own, since Clean
# deletes what the scan lists there.
root="${PROCLEANER_PROFILE:-$HOME/.procleaner-profile}"
export TEMP="$root/Temp" WINDIR="$root/Windows" WININET_CACHE="$root/Cache"
mkdir -p "$TEMP" "$WINDIR/Temp" "$WININET_CACHE"
explorer="$HOME/.mono/registry/CurrentUser/software/microsoft/windows/currentversion/explorer"
mkdir -p "$explorer/recentdocs" "$explorer/runmru"
if [ ! -s "$WININET_CACHE/index" ]; then
    echo "<html></html>" > "$WININET_CACHE/start.htm"
    printf 'http://localhost/start.htm\t%s\t%s\n' "$WININET_CACHE/start.htm" "$(date +%s)" > "$WININET_CACHE/index"
fi
startup="${XDG_CONFIG_HOME:-$HOME/.config}/Microsoft/Windows/Start Menu/Programs/Startup"
mkdir -p "$startup"
if [ -z "$(find "$startup" -maxdepth 1 -type f)" ]; then
    echo "Opened at logon." > "$startup/Notes.txt"
fi
