#!/usr/bin/env bash
# Installs what the machine lacks, builds everything and runs all tests.
# The last line it prints is "N passed, N failed"; it exits non-zero on a failure or when no test ran.
set -uo pipefail
cd "$(dirname "$0")/.."
scripts/install.sh || exit 1
export MONO_IOMAP=all
# The Sage 200 stand-in keeps its company and reports under build/, not in the user's profile;
# each run starts on the demo company afresh.
export SAGE200_DATA_FILE="$PWD/build/sage200/company.json" SAGE200_REPORT_FOLDER="$PWD/build/sage200/Reports"
rm -rf build/sage200
# The programs' settings (connections, options, module order) go to a profile of the tests' own under build/.
export XDG_CONFIG_HOME="$PWD/build/test-home/config" XDG_DATA_HOME="$PWD/build/test-home/data"
dotnet build Prilelia.slnx -nologo -v q -clp:ErrorsOnly || { echo "0 passed, 1 failed"; exit 1; }
passed=0; failed=0; status=0
for project in tests/*/*.??proj; do
  log=$(mktemp)
  xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test "$project" --no-build -nologo 2>&1 | tee "$log"
  rc=${PIPESTATUS[0]}
  if grep -q "Test host process crashed" "$log"; then
    # Mono's test host now and then dies on shutdown; such a run is repeated once.
    echo "test host crashed: running $project again"
    xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test "$project" --no-build -nologo 2>&1 | tee "$log"
    rc=${PIPESTATUS[0]}
  fi
  [ "$rc" -eq 0 ] || status=1
  line=$(grep -E "^(Passed|Failed)! +- Failed: +[0-9]+, Passed: +[0-9]+" "$log" | tail -1)
  if [ -n "$line" ]; then
    failed=$((failed + $(sed -E 's/.*Failed: +([0-9]+),.*/\1/' <<<"$line")))
    passed=$((passed + $(sed -E 's/.*Passed: +([0-9]+),.*/\1/' <<<"$line")))
  elif ! grep -q "No test is available" "$log"; then
    status=1
  fi
  rm -f "$log"
done
scripts/ixlevo-db.sh stop >/dev/null 2>&1 || true
echo "$passed passed, $failed failed"
[ "$passed" -gt 0 ] && [ "$failed" -eq 0 ] && [ "$status" -eq 0 ]
