Imports System.Reflection

<Assembly: AssemblyVersion("6.0.0.0")> 
<Assembly: AssemblyFileVersion("6.0.0.0")> 
