#!/bin/sh
# Stand-in for registry content every Windows host has and Mono's registry lacks: the .NET
# policy key (HKLM, one subkey a framework version) and IE's Internet Settings key (HKCU, online),
# which fmMain reads at start. Values already there are left as they are.
csharp -e '
var hklm = Microsoft.Win32.Registry.LocalMachine;
hklm.CreateSubKey(@"SOFTWARE\Microsoft\.NETFramework\policy\v2.0").Close();
hklm.CreateSubKey(@"SOFTWARE\Microsoft\.NETFramework\policy\v4.0").Close();
var ie = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"Software\Microsoft\Windows\CurrentVersion\Internet Settings");
if (ie.GetValue("GlobalUserOffline") == null) ie.SetValue("GlobalUserOffline", 0);
ie.Close();
'
