using System.Reflection;

[assembly: AssemblyTitle("CsLib")]
[assembly: AssemblyVersion("1.0.0.0")]
