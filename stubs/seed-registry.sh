#!/bin/sh
# Stand-in for the Windows installer's part and for IE 11 itself: seeds Mono's registry (HKLM)
# with the FEATURE_BROWSER_EMULATION value for turboExecutive.exe (11001, IE 11 mode) and IE's
# svcVersion 11.x, as an installer run with administrative rights leaves them.
# Mono cannot set a registry ACL, so without this seed turboExecutive shows its
# "Unable to set IE compatibility mode" message and closes. Run as root.
set -e
hklm=/etc/mono/registry/LocalMachine/software
ie="$hklm/microsoft/internet explorer"
emulation="$hklm/wow6432node/microsoft/internet explorer/main/featurecontrol/feature_browser_emulation"
mkdir -p "$ie" "$emulation"
printf '<values>\n<value name="svcVersion"\ntype="string">11.0.9600.20000</value>\n</values>\n' > "$ie/values.xml"
printf '<values>\n<value name="turboExecutive.exe"\ntype="int">11001</value>\n</values>\n' > "$emulation/values.xml"
