' The shared VB test project reaches the service's Friend classes.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("VbTests")>
