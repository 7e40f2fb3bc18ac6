# Test aid: hides /dev/ttyS* (the consoles), starts the stand-in at /dev/ttyUSB0 when given
# --unit "<unit.sh arguments>", runs the command with ptyioctl preloaded.
d=$(cd "$(dirname "$0")" && pwd)
[ -n "$IN_NS" ] || exec env IN_NS=1 unshare -m sh "$0" "$@"
gcc -shared -fPIC -o /tmp/ptyioctl.so "$d/ptyioctl.c" -ldl || exit 1
for t in /dev/ttyS*; do mount --bind /dev/null "$t"; done
if [ "$1" = --unit ]; then
	socat pty,raw,echo=0,link=/dev/ttyUSB0 EXEC:"sh $d/unit.sh $2" & unit=$!
	shift 2
	sleep 1
fi
LD_PRELOAD=/tmp/ptyioctl.so "$@"
ret=$?
[ -z "$unit" ] || { kill $unit; rm -f /dev/ttyUSB0; }
exit $ret
