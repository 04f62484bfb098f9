#!/usr/bin/env bash
# Installs what is missing, builds, and starts the programs or the tests (see README.md).
# Usage: bash run.sh test | bash run.sh <program> [arguments]
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
export MONO_IOMAP=all TEMP=${TEMP:-/tmp/pririrex} DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
export temp=$TEMP PATH="$ROOT/.tools:$PATH"
mkdir -p "$TEMP"

setup() {
  local pkgs="mono-devel curl xvfb xauth libgdiplus mono-4.0-service ca-certificates-mono iproute2 dnsutils"
  if ! dpkg -s $pkgs >/dev/null 2>&1; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $pkgs >/dev/null
  fi
  # PowerShell, which the MibeNix code runs as powershell.exe
  [ -x .tools/pwsh ] || dotnet tool install PowerShell --version 7.6.10 --tool-path .tools >/dev/null
  printf '#!/bin/sh\nexec "$(dirname "$0")/pwsh" "$@"\n' > .tools/powershell.exe && chmod +x .tools/powershell.exe
  dotnet build PririRex.sln -nologo -v q -clp:ErrorsOnly
  # The stand-ins' host names point at this machine.
  local hosts="panel-backup.example panel-testing.example download.example server-testing.example pool.ntp.org ast.prod-portal.example"
  grep -q "$hosts" /etc/hosts || echo "127.0.0.1 $hosts" >> /etc/hosts
}

panel() {   # the web panel stand-in on port 80, started once, behind the portal stand-in's HTTPS
  portal
  curl -s -o /dev/null http://panel-backup.example/api/v1/version ||
    { nohup mono build/PanelServer.exe >> "$TEMP/PanelServer.log" 2>&1 &
      for _ in $(seq 50); do curl -s -o /dev/null http://panel-backup.example/api/v1/version && break; sleep 0.2; done; }
}

portal() {   # the portal API stand-in on 443, with a certificate made here and trusted by Mono
  local dir=/etc/pririrex-portal
  if ! openssl x509 -in $dir/portal.crt -noout -ext subjectAltName 2>/dev/null | grep -q download.example; then
    mkdir -p $dir && pkill -f build/PortalServer.exe || true
    openssl req -x509 -newkey rsa:2048 -nodes -keyout $dir/portal.key -out $dir/portal.crt -days 365 \
      -subj "/CN=ast.prod-portal.example" -addext "subjectAltName=DNS:ast.prod-portal.example,DNS:panel-backup.example,DNS:panel-testing.example,DNS:download.example" 2>/dev/null
    openssl pkcs12 -export -in $dir/portal.crt -inkey $dir/portal.key -out $dir/portal.pfx -passout pass: \
      -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1
    cp $dir/portal.crt /usr/local/share/ca-certificates/pririrex-portal.crt
    update-ca-certificates >/dev/null 2>&1
    cert-sync --quiet /etc/ssl/certs/ca-certificates.crt >/dev/null 2>&1
  fi
  pgrep -f build/PortalServer.exe >/dev/null ||
    { nohup mono build/PortalServer.exe $dir/portal.pfx >> "$TEMP/PortalServer.log" 2>&1 & sleep 1; }
}

# The DNS server runs in its own network namespace, whose resolv.conf names the host end of a
# veth pair, where the upstream DNS stand-in answers from a zone table.
NS=pririrex-dns NS_HOST=10.53.0.1 NS_DNS=10.53.0.2
dnsns() {   # dnsns <zone file>
  if ! ip netns list | grep -qw $NS; then
    ip netns add $NS
    ip link add pr-host type veth peer name pr-dns
    ip link set pr-dns netns $NS
    ip addr add $NS_HOST/24 dev pr-host && ip link set pr-host up
    ip netns exec $NS sh -c "ip addr add $NS_DNS/24 dev pr-dns && ip link set pr-dns up && ip link set lo up"
  fi
  mkdir -p /etc/netns/$NS
  echo "nameserver $NS_HOST" > /etc/netns/$NS/resolv.conf
  { grep -v "ast.prod-portal.example" /etc/hosts; echo "$NS_HOST ast.prod-portal.example"; } > /etc/netns/$NS/hosts
  pkill -f build/UpstreamDns.exe || true
  nohup mono build/UpstreamDns.exe $NS_HOST "$1" >> "$TEMP/UpstreamDns.log" 2>&1 &
  sleep 1
}

run_tests() {
  local passed=0 failed=0 line
  for asm in PririRex.Tests PririRex.VBTests; do
    (cd build && mono xunit.console.exe $asm.dll -noappdomain -parallel none) | tee "$TEMP/$asm.out" || true
    line=$(grep -E "^ *$asm +Total:" "$TEMP/$asm.out" || echo "Total: 0, Errors: 1, Failed: 0, Skipped: 0")
    t=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$line"); e=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$line")
    f=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$line"); s=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$line")
    passed=$((passed + t - f - s)); failed=$((failed + f + e))
  done
  pkill -f build/PanelServer.exe || true
  pkill -f build/NtpServer.exe || true
  pkill -f build/PortalServer.exe || true
  pkill -f build/UpstreamDns.exe || true
  pkill -f mono-service.exe && sleep 2 || true   # services the tests started (their OnStop runs)
  pkill -f pririrex.dns.exe || true
  pkill -f build/PririRex.exe || true
  ip netns pids $NS 2>/dev/null | xargs -r kill || true
  pkill -f "Xvfb :99" || true
  echo "$passed passed, $failed failed"
  [ "$failed" -eq 0 ]
}

reg() {   # reg 'HKEY_LOCAL_MACHINE\Key' name value: a registry value, as Windows or an installer holds it
  csharp -e "Microsoft.Win32.Registry.SetValue(@\"$1\", \"$2\", $3);"
}

xvfb() {   # a display for the Windows Forms programs
  [ -n "${DISPLAY:-}" ] && return
  Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 &
  export DISPLAY=:99
  sleep 1
}

cmd=${1:-}; shift || true
setup
case "$cmd" in
  test) panel; portal; dnsns tests/data/zone.txt; xvfb; run_tests ;;
  cmdconfigure) panel; mono build/pririrex.cmdconfigure.exe "$@" ;;
  debugtests)
    export windir=$TEMP/Windows
    mkdir -p "$windir/Sysnative" && cp build/wuaueng.dll "$windir/Sysnative/"
    reg 'HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Powershell\3\PowerShellEngine' PowerShellVersion '"5.1.19041.1"'
    reg 'HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Client' Version '"4.8.09032"'
    mono build/pririrex.debugtests.exe ;;
  updater)   # registers the update service as its installer would, then starts or restarts it
    panel
    [ -z "${RELEASE_VERSION:-}" ] || curl -s -o /dev/null -d "version=$RELEASE_VERSION&msi=${RELEASE_MSI:-}" http://panel-backup.example/_panel/set
    reg 'HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\PririRex Update Service' ImagePath "\"$ROOT/build/pririrex.updaterservice.exe\""
    mono build/pririrex.updater.exe ;;
  refresh|check) mono build/pririrex.$cmd.exe "$@" ;;
  gui)   # the installer registers the ValneLin service; the window needs it
    panel; xvfb
    reg 'HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\ValneLin PririRex Module' Start 2
    reg 'HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\ValneLin PririRex Module' Type 16
    mono build/pririrex.gui.exe ;;
  update) mono build/MibeNix.Update.exe "$@" ;;
  pririrex) portal; xvfb; mono build/PririRex.exe "$@" ;;   # [/minimized] [/skipmutex]
  service)   # registers the protection service as its installer would, then starts (or stops) it
    pkill -f build/UpstreamDns.exe || true
    reg 'HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\PririRex.Service' ImagePath "\"$ROOT/build/PririRex.Service.exe\""
    action=${1:-start}
    csharp -r:build/ServiceControl.dll -e "var sc = new System.ServiceProcess.ServiceController(\"PririRex.Service\"); sc.${action^}(); sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.$([ "$action" = stop ] && echo Stopped || echo Running), TimeSpan.FromSeconds(30)); Console.WriteLine(sc.Status);" ;;
  dns)   # dns <zone file> [<rules.json>]: upstream names, and the blocklist to encrypt into bds.dat
    portal; dnsns "$1"
    [ -z "${2:-}" ] || mono build/RulesWriter.exe "$2"
    ip netns exec $NS env MONO_IOMAP=all TEMP="$TEMP" temp="$TEMP" mono build/pririrex.dns.exe ;;
  notify|uninstaller|configure) panel; xvfb; mono build/pririrex.$cmd.exe "$@" ;;
  *) echo "usage: bash run.sh test | cmdconfigure [bypass] | debugtests | updater | refresh | check | gui | notify <command line> | uninstaller [--disable-only] | configure | update <installFolder> <stagingFolder> | pririrex [/minimized] | dns <zone file> [rules.json] | service [stop]" >&2; exit 2 ;;
esac
