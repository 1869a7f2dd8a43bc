#!/usr/bin/env bash
# Starts the stand-ins (core server, Zebra printer) and the label printer window against them under
# Xvfb. Where no settings file exists yet, it seeds one that points the printer at 127.0.0.1 and the
# M5e reader stand-in at stubs/Mercury/field.txt; the program writes its other settings on start.
# Extra arguments go to the program. Needs a build first: dotnet build CabineTRACK.sln
set -u
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
bin=bin/Debug/net48
settings="/usr/share/RenleTro/CabineTRACK Label Printer/LabelPrinter.config"
if [ ! -f "$settings" ]; then
  mkdir -p "$(dirname "$settings")"
  cat > "$settings" <<XML
<?xml version="1.0"?>
<configuration>
  <AppConfig>
    <add key="PrinterIPAddress" value="127.0.0.1" />
    <add key="M5eReaderUri" value="tmr://$PWD/stubs/Mercury/field.txt" />
  </AppConfig>
</configuration>
XML
fi
mono stubs/CoreServer/$bin/CoreServerStandIn.exe & core=$!
mono stubs/ZebraPrinter/$bin/ZebraPrinterStandIn.exe 9100 & printer=$!
trap 'kill $core $printer 2>/dev/null' EXIT
xvfb-run -a -s "-screen 0 1024x768x24" mono CabineTRACKLabelPrinter/src/$bin/CabineTRACKLabelPrinter.exe "$@"
