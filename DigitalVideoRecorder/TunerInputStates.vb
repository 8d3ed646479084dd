#Region "Imports"

Imports System.ServiceProcess

Imports ElvaRia.CvControls.ChangingChannelUnit
Imports ElvaRia.Components.Capture

#End Region

''' <summary>
''' Enumerates the states that a tuner input device is in
''' </summary>
''' <remarks></remarks>
Public Enum TunerInputStates
    ''' <summary>
    ''' Idle is first, so it is 0 and the default value of an unassigned variable.
    ''' </summary>
    Idle
    Previewing
    Switching
    Scanning
End Enum
