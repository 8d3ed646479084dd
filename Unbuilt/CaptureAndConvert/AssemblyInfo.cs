using System.Reflection;
using System.Runtime.CompilerServices;

[assembly: AssemblyTitle("Capture&Convert247")]
[assembly: AssemblyProduct("Capture&Convert247")]
[assembly: AssemblyVersion("1.6.1.1")]
