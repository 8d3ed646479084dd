<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("VbTests")>
<Assembly: System.Reflection.AssemblyTitle("ElvaRia Subtitle Creator")>
