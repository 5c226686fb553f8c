Imports System.Reflection
Imports System.Runtime.InteropServices

' General Information about an assembly is controlled through the following 
' set of attributes. Change these attribute values to modify the information
' associated with an assembly.

' Review the values of the assembly attributes

<Assembly: AssemblyCompany("Prilelia")> 
<Assembly: AssemblyProduct("IxleVo Intelligence")> 
<Assembly: AssemblyCopyright("Copyright @ 2013-2023 Prilelia Business Solutions")> 
<Assembly: AssemblyTrademark("")> 

#If DEBUG Then
<Assembly: AssemblyConfiguration("Debug")> 
#Else
<Assembly: AssemblyConfiguration("Release")>
#End If

'The following GUID is for the ID of the typelib if this project is exposed to COM
<Assembly: Guid("63ac9881-aa90-40a7-8a59-5433318fba0a")>
