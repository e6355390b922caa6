Imports System.Reflection
Imports System.Runtime.InteropServices
Imports braraVio.AddOns.TaskManager
<Assembly: ComVisible (false)>
<Assembly: Guid ("6eb09f78-b4d1-4e6d-92fd-17c0d98e0e85")>
<Assembly: AssemblyTitle ("braraVio AddOns Task Manager Database Repository")>
<Assembly: AssemblyDescription ("Contains AddOns Task Manager Database Repository tools.")>
<Assembly: AssemblyConfiguration ("")>
<Assembly: AssemblyCompany ("braraVio & Co. GmbH")>
<Assembly: AssemblyProduct ("orgDB")>
<Assembly: AssemblyCopyright ("Copyright © braraVio & Co. GmbH")>
<Assembly: AssemblyTrademark ("")>
<Assembly: AssemblyCulture ("")>
