Namespace OBLETRA
    ''' <summary>
    ''' Four OS values; Windows7 is 0, so it is the default of an unset field.
    ''' </summary>
    Public Enum OSVersionEnum
        Windows7
        WindowsXP
        WindowsVista
        OtherOS
    End Enum
End Namespace
