#!/usr/bin/env bash
# End to end: starts both sample sites with start.sh, opens each WebForm1.aspx, presses
# Button1 and Button2 in each, and checks that every press ends in the licence refusal and in no
# other error. Stops what it started, by process id.
set -u
ROOT=$(cd "$(dirname "$0")/.." && pwd)
export LINEGRAPH_PORT=${LINEGRAPH_PORT:-8090}
BASE="http://127.0.0.1:$LINEGRAPH_PORT"
WORK=$(mktemp -d)
"$ROOT/start.sh" > "$WORK/start.log" 2>&1 &
START_PID=$!
trap 'kill $START_PID 2>/dev/null; wait $START_PID 2>/dev/null; rm -rf "$WORK"' EXIT

passed=0; failed=0
check() { # name, condition result
    if [ "$2" = 0 ]; then passed=$((passed + 1)); echo "ok: $1"; else failed=$((failed + 1)); echo "FAILED: $1"; fi
}
hidden() { # field name, page -> value
    grep -o "name=\"$1\" id=\"$1\" value=\"[^\"]*\"" "$2" | sed 's/.*value="//; s/"$//'
}

for i in $(seq 1 120); do
    [ "$(curl -s -o /dev/null -m 5 -w '%{http_code}' "$BASE/vb/WebForm1.aspx")" = 200 ] && break
    kill -0 $START_PID 2>/dev/null || break
    sleep 2
done

for site in vb cs; do
    page="$WORK/$site.html"
    curl -s -m 120 -o "$page" -w '%{http_code}' "$BASE/$site/WebForm1.aspx" > "$WORK/code"
    grep -q 200 "$WORK/code" && grep -q 'name="Button1"' "$page" && grep -q 'name="Button2"' "$page"
    check "$site: GET WebForm1.aspx shows the form with both buttons" $?
    for button in Button1 Button2; do
        out="$WORK/$site-$button.html"
        curl -s -m 120 -o "$out" "$BASE/$site/WebForm1.aspx" \
            --data-urlencode "__VIEWSTATE=$(hidden __VIEWSTATE "$page")" \
            --data-urlencode "__EVENTVALIDATION=$(hidden __EVENTVALIDATION "$page")" \
            -d TextBoxTitle=Sample -d TextBoxH=X -d TextBoxV=Y -d TextBackColor=White \
            -d TextGraphColor=Beige -d TextBoxMajor=5 -d TextBoxMinor=1 -d TextBoxLines=2 \
            -d TextBoxPoints=10 -d DropDownX=Year -d CheckBoxLine=on \
            --data-urlencode "$button=pressed"
        # The one error shown is the refusal, raised by the render call at the end of the handler
        grep -q '<h2 class="exceptionMessage">Ralnorix LineGraph5M control is not licensed for use.</h2>' "$out" &&
            grep -A1 'CreateGraphSessionVariable' "$out" | grep -q "WebForm1.${button}_Click"
        check "$site: $button ends in the licence refusal" $?
    done
done
echo "$passed passed, $failed failed"
[ "$failed" = 0 ]
