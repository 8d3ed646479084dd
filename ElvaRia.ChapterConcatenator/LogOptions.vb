''' <summary>
''' Combinable logging flags; All sets the low eight bits, covering every option.
''' </summary>
<Flags>
Public Enum LogOptions
    Entry = 1
    [Exit] = 2
    ExecutionTime = 4

    All = &HFF
End Enum
