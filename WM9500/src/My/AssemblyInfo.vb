Imports System.Reflection
Imports System.Runtime.InteropServices

' General information about the assembly. FormSplash and FormAbout show the version and
' copyright through My.Application.Info; Application.ProductName is the title of message boxes.
<Assembly: AssemblyTitle("WM9500")>
<Assembly: AssemblyDescription("Scans the electromagnetic noise around a device with a hand-held probe and shows it as noise maps.")>
<Assembly: AssemblyCompany("WM9500")>
<Assembly: AssemblyProduct("WM9500")>
<Assembly: AssemblyCopyright("Copyright (C) WM9500")>
<Assembly: AssemblyTrademark("")>

<Assembly: ComVisible(False)>

<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("1.0.0.0")>
