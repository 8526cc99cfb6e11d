#!/usr/bin/env bash
# Builds, tests or starts the comandas administrator on this machine (Mono).
#   bash run.sh build | test | start
# The folder drive/ stands in for drive C: (the program's paths are resolved under it by MONO_IOMAP=all).
set -e
cd "$(dirname "$0")"
ROOT=$PWD
export MONO_IOMAP=all LANG=pt_BR.UTF-8
PORTA=${PORTA:-14333} # the SQL Server stand-in's port

build() {
  dotnet build -c Release -v q -nologo -clp:ErrorsOnly src/AdministradorComandas.vbproj
  dotnet build -c Release -v q -nologo -clp:ErrorsOnly stubs/SqlServer/SqlServerStandIn.vbproj
}

# Lays out drive/ (C:\Ms\Comandas\Resp, \Setores, C:\Ms\Sellerionet, a link for each spelling the code uses).
drive() {
  local d=$1
  mkdir -p "$d/C:/Ms/Comandas/Resp" "$d/C:/Ms/Comandas/Setores" "$d/C:/Ms/Sellerionet" "$d/dados"
  ln -sfn C: "$d/c:"; ln -sfn Ms "$d/C:/ms"
  ln -sfn Sellerionet "$d/C:/Ms/SelleRioNet"; ln -sfn Sellerionet "$d/C:/Ms/sellerionet"
  sed "s/127.0.0.1,14333/127.0.0.1,$PORTA/" src/Sellerionet.ini > "$d/C:/Ms/Sellerionet/Sellerionet.ini"; cp src/Setores/*.ini "$d/C:/Ms/Comandas/Setores/"
}

sqlserver() { # starts a SQL Server stand-in of its own for the folder $1 (on the first free port from $PORTA), stopped on exit
  mkdir -p "$1"; while (echo > /dev/tcp/127.0.0.1/$PORTA) 2>/dev/null; do PORTA=$((PORTA + 1)); done
  mono stubs/SqlServer/bin/Release/net48/SqlServerStandIn.exe stubs/SqlServer/SqlServerStandIn.ini "Porta=$PORTA" "PastaDados=$1/dados" > "$1/sqlserver.log" 2>&1 &
  SQLPID=$!; trap 'kill $SQLPID 2>/dev/null || true' EXIT
  for _ in $(seq 50); do (echo > /dev/tcp/127.0.0.1/$PORTA) 2>/dev/null && return; sleep 0.2; done
}

x() { if [ -n "$DISPLAY" ]; then "$@"; else xvfb-run -a "$@"; fi; }

case "$1" in
  build) build ;;
  test)
    build
    dotnet build -c Release -v q -nologo -clp:ErrorsOnly tests/AdministradorComandas.Tests.vbproj
    rm -rf "$ROOT/drive-tests"; sqlserver "$ROOT/drive-tests"; drive "$ROOT/drive-tests"
    cd "$ROOT/drive-tests" && x mono "$ROOT/tests/bin/Release/net48/AdministradorComandas.Tests.exe" ;;
  start)
    build; sqlserver "$ROOT/drive"; drive "$ROOT/drive"
    cd "$ROOT/drive" && x mono "$ROOT/src/bin/Release/net48/AdministradorComandas.exe" ;;
  *) echo "usage: bash run.sh build|test|start"; exit 2 ;;
esac
