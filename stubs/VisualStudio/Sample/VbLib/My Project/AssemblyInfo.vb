Imports System.Reflection

<Assembly: AssemblyTitle("VbLib")>
<Assembly: AssemblyVersion("1.0.0.0")>
