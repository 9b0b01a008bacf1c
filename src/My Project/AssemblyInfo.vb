Imports System
Imports System.Reflection
Imports System.Runtime.InteropServices

' General Information about an assembly is controlled through the following
' set of attributes. Change these attribute values to modify the information
' associated with an assembly.

' Review the values of the assembly attributes

<Assembly: AssemblyTitle("Template")>
<Assembly: AssemblyDescription("Template, the generic desktop application of GalnoTor Systems")>
<Assembly: AssemblyCompany("GalnoTor Systems")>
<Assembly: AssemblyProduct("Template")>
<Assembly: AssemblyCopyright("Copyright © GalnoTor Systems 2021")>
<Assembly: AssemblyTrademark("")>

<Assembly: ComVisible(False)>

' Version information for an assembly consists of the following four values:
'
'      Major Version
'      Minor Version
'      Build Number
'      Revision
'
' The build number, 20, is uApp.App_build_number (Kernel.vb); the revision date is
' cKernel_version, 2021-05-23.
<Assembly: AssemblyVersion("1.0.20.0")>
<Assembly: AssemblyFileVersion("1.0.20.0")>

<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Template.Tests")>
