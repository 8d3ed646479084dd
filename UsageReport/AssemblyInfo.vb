<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("VbTests")>
