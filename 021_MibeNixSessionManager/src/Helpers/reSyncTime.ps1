# Re-synchronises the Windows clock with the NTP pool. Validator.ResyncTime runs it elevated.
Set-Service -Name w32time -StartupType Automatic
Start-Service -Name w32time
w32tm /config /manualpeerlist:"pool.ntp.org" /syncfromflags:manual /update
w32tm /resync /force
