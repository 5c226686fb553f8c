using System.Reflection;
using System.Runtime.InteropServices;

// General Information about an assembly is controlled through the following 
// set of attributes. Change these attribute values to modify the information
// associated with an assembly.
[assembly: AssemblyTitle("Excelerator for Sage 200 - Supplier Purchasing Addin")]
[assembly: AssemblyDescription("Supplier Purchasing Addin for Excelerator for Sage 200.")]
[assembly: AssemblyConfiguration("")]
[assembly: AssemblyCompany("Prilelia")]
[assembly: AssemblyProduct("Excelerator for Sage 200 - Supplier Purchasing Addin")]
[assembly: AssemblyCopyright("Copyright © Prilelia 2020")]
[assembly: AssemblyTrademark("")]
[assembly: AssemblyCulture("")]

// Setting ComVisible to false makes the types in this assembly not visible 
// to COM components.  If you need to access a type in this assembly from 
// COM, set the ComVisible attribute to true on that type.
[assembly: ComVisible(false)]

// The following GUID is for the ID of the typelib if this project is exposed to COM
[assembly: Guid("C099F29E-92E9-4D3A-BE76-7A48FC775131")]

// Version information for an assembly consists of the following four values:
//
//      Major Version
//      Minor Version 
//      Build Number
//      Revision
//
// You can specify all the values or you can default the Build and Revision Numbers 
// by using the '*' as shown below:
[assembly: AssemblyVersion("3.5.*")]
[assembly: AssemblyFileVersion("3.5.152.0")]
