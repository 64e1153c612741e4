# Sourced by test.sh and start.sh: builds the program, its tests and the stand-ins, installs the
# schemas and the PDFView stand-in under the C: drive (/), starts Xvfb when there is no DISPLAY and
# the service stand-in, and sets the environment every run needs (the Windows host stand-in, its
# opener's folder and its System32 on PATH).
set -e
cd "$(dirname "${BASH_SOURCE[0]}")/.."
ROOT=$(pwd)
mkdir -p out
gcc -shared -fPIC -O2 -o out/winhost.so stubs/win32/winhost.c -ldl
dotnet build tests/ZendaRia.Tests/ZendaRia.Tests.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build stubs/services/StandIn.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build stubs/PDFView/PDFView.vbproj -nologo -v q -clp:ErrorsOnly
mkdir -p /VeltaTia/Conector/Schemas /VeltaTia/P.Auxiliares/SumatraPDF
cp src/Schemas/*.xsd /VeltaTia/Conector/Schemas/
cp stubs/PDFView/bin/Debug/net48/PDFView.exe /VeltaTia/P.Auxiliares/SumatraPDF/
if [ -z "${DISPLAY:-}" ]; then
  export DISPLAY=:77
  pgrep -f "Xvfb :77" >/dev/null || (Xvfb :77 -screen 0 1024x768x24 >/dev/null 2>&1 &)
  sleep 1
fi
export STANDIN_PORT=${STANDIN_PORT:-3128}
export STANDIN_DIR=$ROOT/out/standin
export http_proxy=http://127.0.0.1:$STANDIN_PORT
if ! (exec 3<>/dev/tcp/127.0.0.1/$STANDIN_PORT) 2>/dev/null; then
  (mono stubs/services/bin/Debug/net48/StandIn.exe >out/standin.log 2>&1 &)
  for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$STANDIN_PORT) 2>/dev/null && break; sleep 0.2; done
fi
export LD_PRELOAD=$ROOT/out/winhost.so
export WINHOST_OPENED=$ROOT/out/opened
export PATH=$ROOT/stubs/win32/System32:$PATH
set +e
