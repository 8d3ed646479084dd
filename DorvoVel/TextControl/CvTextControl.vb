' Keeps an input delay that is bounded by CvConstants limits and announces each accepted change
' through InputDelayChanged. The property setter and Reset both go through SetInputDelay, so every
' write is range-checked in one place.
Namespace TextControl
    Friend Class CvTextControl
#Region "Events"
        Friend Event InputDelayChanged(ByVal sender As Object, ByVal e As EventArgs)
#End Region

#Region "Declarations"
        ''' <summary>
        ''' Starts at the normal delay without raising InputDelayChanged; only later writes raise
        ''' it.
        ''' </summary>
        Private dcmInputDelay As Decimal = CvConstants.NORMAL_INPUT_DELAY
#End Region

#Region "Properties"
        Friend Property InputDelay() As Decimal
            Get
                Return Me.dcmInputDelay
            End Get
            Set(ByVal value As Decimal)
                Me.SetInputDelay(value)
            End Set
        End Property
#End Region

#Region "Routines"
        Friend Sub Reset()
            Me.SetInputDelay(CvConstants.NORMAL_INPUT_DELAY)
        End Sub
        ''' <summary>
        ''' The range is inclusive; a value outside MIN..MAX is silently dropped and no event is
        ''' raised. The event fires on every accepted write, even when the value has not changed.
        ''' </summary>
        Private Sub SetInputDelay(ByVal dcmNewDelay As Decimal)
            Try
                If dcmNewDelay >= CvConstants.MIN_INPUT_DELAY And dcmNewDelay <= CvConstants.MAX_INPUT_DELAY Then
                    Me.dcmInputDelay = dcmNewDelay
                    RaiseEvent InputDelayChanged(Me, EventArgs.Empty)
                End If
            Catch cntEx As System.Threading.ThreadAbortException
                Throw cntEx
            Catch cntEx As Exception
                Call CvLog.RecordMessage(cntEx, "Error occurred while setting the input delay." & vbCrLf & "Value: " & dcmNewDelay, "{C7BACB2E-6653-4ef6-9D90-CA18434E2D7C}")
            End Try
        End Sub
#End Region

    End Class


End Namespace
