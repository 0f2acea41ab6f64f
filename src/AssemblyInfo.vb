Imports System
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows

' 一般組件資訊是透過以下這組屬性控制項來控制。修改這些
' 屬性控制項的值，可以修改與組件關聯的資訊。
<Assembly: AssemblyTitle("Wallpaper")>
<Assembly: AssemblyDescription("")>
<Assembly: AssemblyConfiguration("")>
<Assembly: AssemblyCompany("")>
<Assembly: AssemblyProduct("Wallpaper")>
<Assembly: AssemblyCopyright("Copyright © 2011")>
<Assembly: AssemblyTrademark("")>
<Assembly: AssemblyCulture("")>
<Assembly: ComVisible(False)>
<Assembly: CLSCompliant(False)> 

' 組件的版本資訊是由下列四個值所組成:
'
'      主要版本
'      次要版本
'      組建編號
'      Revision
'
' 可指定所有的值，或將組建編號和 Revision 值設為預設，
' 只要使用 '*' 即可。

<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("1.0.0.0")>
