# Plain stand-in for the DWM-03N unit: answers its serial protocol on stdin/stdout.
# Arguments: type category destination bandcode mode(ok|blank|dead) logfile
mode=$5 wm=
while IFS= read -r line; do
	line=$(printf %s "$line" | tr -d '\r')
	echo "$line" >> "$6"
	case $line in
	ID) r="DWM03N $1" ;;
	DST) r=NG; [ "$mode" = ok ] && r="$2,$3" ;;
	BND) r=$4 ;;
	"WM "*) wm=1; r=OK ;;
	W[CFR]" "*) r=OK ;;
	RST) [ "$mode$wm" = blank1 ] && mode=ok; r=OK ;;
	*) r=NG ;;
	esac
	printf '%s\r\n' "$r"
done
