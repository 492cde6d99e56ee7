# Sourced by the notepad.exe and explorer.exe stand-ins. Mono drops the backslashes of the
# argument string: the path is then found by matching what is left against the folders on the way.
# lost DIR REST: prints the path under DIR that REST names once its separators are put back.
lost() {
  [ -e "$1/$2" ] && { printf '%s' "$1/$2"; return 0; }
  for d in "$1"/* "$1"/.[!.]*; do
    n=${d##*/}
    case "$2" in "$n"?*) [ -d "$d" ] && r=${2#"$n"} && lost "$d" "${r#/}" && return 0;; esac
  done
  return 1
}
