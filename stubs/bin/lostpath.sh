# Sourced by the notepad.exe and explorer.exe stand-ins. Mono drops the backslashes of the
# argument string: the path is then found by matching what is left against the folders on the way.
# found PATH: prints PATH where it is there, else the path that it names once its separators are put back.
found() {
  [ -e "$1" ] && { printf '%s' "$1"; return 0; }
  case "$1" in /*) lost "" "${1#/}";; *) lost . "$1";; esac
}
# lost DIR REST: prints the path under DIR that REST names once its separators are put back.
lost() {
  [ -e "$1/$2" ] && { printf '%s' "$1/$2"; return 0; }
  for d in "$1"/* "$1"/.[!.]*; do
    n=${d##*/}
    case "$2" in "$n"?*) [ -d "$d" ] && r=${2#"$n"} && lost "$d" "${r#/}" && return 0;; esac
  done
  return 1
}
