Imports System.Reflection
Imports System.Runtime.CompilerServices

<Assembly: AssemblyTitle("NG-MScan")>
<Assembly: AssemblyDescription("M-Bus scanner, reader and simulator")>
<Assembly: AssemblyCompany("Belrarex Sàrl")>
<Assembly: AssemblyProduct("NG-MScan 2")>
<Assembly: AssemblyCopyright("Copyright © Belrarex Sàrl")>
<Assembly: AssemblyVersion("2.1.7.0")>
<Assembly: AssemblyFileVersion("2.1.7.0")>
<Assembly: InternalsVisibleTo("NGMScan.Tests")>
