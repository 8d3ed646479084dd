' Holds two independent groups of playback settings, each raising a change event whenever one of
' its values is stored. NavigationSpeed keeps a speed, a speed scale and an accuracy, storing a
' new value only when it passes a range check and otherwise keeping the old value without raising
' any event. PlaybackSpeed keeps a playback rate and a pitch rate, clamping normal changes to a
' fixed band. Its fast-forward methods bypass that band and remember the values from before
' fast-forward so they can be restored later. CvPlaybackControl creates one of each and resets
' both together.
Namespace PlayerControl
Friend Class CvPlaybackControl
    Friend Class NavigationSpeed
        Friend Event PlaybackNavigationAccuracyChanged(ByVal sender As Object, ByVal e As EventArgs)
        Friend Event PlaybackNavigationSpeedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Friend Event PlaybackNavigationSpeedScaleChanged(ByVal sender As Object, ByVal e As EventArgs)
        Private intNaviAccuracy As Int32
        ''' <summary>
        ''' The field initializers set speed and scale to their normal constants directly, so no
        ''' change event fires at construction.
        ''' </summary>
        Private lngNavigationSpeed As Long = CvConstants.NORMAL_NAVIGATION_SPEED
        Private intNavigationSpeedScale As Int32 = CvConstants.NORMAL_NAVIGATION_SPEED_SCALE

        ''' <summary>
        ''' Starts at 3, the same value ResetNavigationAccuracy restores.
        ''' </summary>
        Friend Sub New()
            intNaviAccuracy = CvConstants.NORMAL_NAVIGATION_SPEED_ACCURACY
        End Sub

        Friend Property Speed() As Long
            Get
                Return lngNavigationSpeed
            End Get
            Set(ByVal value As Long)
                SetNavigationSpeed(value)
            End Set
        End Property

        Friend Property NavigationSpeedScale() As Int32
            Get
                Return intNavigationSpeedScale
            End Get
            Set(ByVal value As Int32)
                SetNavigationSpeedScale(value)
            End Set
        End Property

        Friend Property NavigationAccuracy() As Int32
            Get
                Return intNaviAccuracy
            End Get
            Set(ByVal value As Int32)
                SetNavigationAccuracy(value)
            End Set
        End Property

        ''' <summary>
        ''' Speed is reset before scale, so the scale check in SetNavigationSpeedScale multiplies by
        ''' the normal speed rather than by whatever speed was set before.
        ''' </summary>
        Friend Sub Reset()
            ResetNavigationAccuracy()
            ResetNavigationSpeed()
            ResetNavigationSpeedScale()
        End Sub

        Friend Sub ResetNavigationAccuracy()
            SetNavigationAccuracy(CvConstants.NORMAL_NAVIGATION_SPEED_ACCURACY)
        End Sub

        Friend Sub ResetNavigationSpeed()
            SetNavigationSpeed(CvConstants.NORMAL_NAVIGATION_SPEED)
        End Sub

        Friend Sub ResetNavigationSpeedScale()
            SetNavigationSpeedScale(CvConstants.NORMAL_NAVIGATION_SPEED_SCALE)
        End Sub

        ''' <summary>
        ''' Both bounds are inclusive; an out-of-range value is dropped silently with no event. A
        ''' value equal to the current speed still raises the event.
        ''' </summary>
        Private Sub SetNavigationSpeed(ByVal lngNewSpeed As Long)
            If lngNewSpeed >= CvConstants.MIN_NAVIGATION_SPEED And lngNewSpeed <= CvConstants.MAX_NAVIGATION_SPEED Then
                lngNavigationSpeed = lngNewSpeed
                RaiseEvent PlaybackNavigationSpeedChanged(Me, EventArgs.Empty)
            End If
        End Sub

        Private Sub SetNavigationSpeedScale(ByVal intNewScale As Int32)
            Try
                ' And evaluates both operands, so the product is computed even when the scale is
                ' zero or negative. Later speed changes are not rechecked against the stored
                ' scale.
                If intNewScale > 0 And lngNavigationSpeed * intNewScale <= Long.MaxValue Then
                    intNavigationSpeedScale = intNewScale
                    RaiseEvent PlaybackNavigationSpeedScaleChanged(Me, EventArgs.Empty)
                End If
            Catch ex As Threading.ThreadAbortException
                Throw ex
            Catch ex As Exception
                CvLog.RecordMessage(ex, _
                    "Error occurred while setting navigation speed scale.", _
                    "{EB558B2D-D926-4ca5-8461-B94903B97A78}")
            End Try
        End Sub

        Private Sub SetNavigationAccuracy(ByVal intNewAccuracy As Int32)
            ' The range is inclusive at both ends; rejected values raise no event.
            If intNewAccuracy >= CvConstants.MIN_NAVIGATION_SPEED_ACCURACY And intNewAccuracy <= CvConstants.MAX_NAVIGATION_SPEED_ACCURACY Then
                intNaviAccuracy = intNewAccuracy
                RaiseEvent PlaybackNavigationAccuracyChanged(Me, EventArgs.Empty)
            End If
        End Sub
    End Class

    Friend Class PlaybackSpeed
        Friend Event PlaybackRateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Friend Event PlaybackPitchChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ''' <summary>
        ''' These hold what StartFastForwardRate saved. Their initial value of 1 means
        ''' StopFastForwardRate called without a prior start returns to 1x.
        ''' </summary>
        Private dblOldPlaybackRate As Double = 1
        Private dblOldPlaybackPitch As Double = 1
        Private dblPlaybackRate As Double = 1
        Private dblPlaybackPitchRate As Double = 1
        ''' <summary>
        ''' Set by StartFastForwardRate and cleared by any clamped SetPlaybackRate call, including
        ''' the one in StopFastForwardRate. The next start therefore saves fresh values.
        ''' </summary>
        Private blFastForward As Boolean = False

        Friend Property PlaybackRate() As Double
            Get
                Return dblPlaybackRate
            End Get
            Set(ByVal value As Double)
                ' Setting the rate overwrites the pitch with the same value, and the rate event
                ' fires before the pitch event. For example, assigning 2.0 stores 1.618 in both
                ' fields.
                SetPlaybackRate(value, True)
                SetPlaybackPitchRate(value, True)
            End Set
        End Property

        Friend Property PlaybackPitchRate() As Double
            Get
                Return dblPlaybackPitchRate
            End Get
            Set(ByVal value As Double)
                SetPlaybackPitchRate(value, True)
            End Set
        End Property

        ''' <summary>
        ''' ResetPlaybackRate also resets the pitch, so a full Reset raises PlaybackPitchChanged
        ''' twice around one PlaybackRateChanged.
        ''' </summary>
        Friend Sub Reset()
            ResetPlaybackPitch()
            ResetPlaybackRate()
        End Sub

        Friend Sub ResetPlaybackRate()
            SetPlaybackRate(1, True)
            ResetPlaybackPitch()
        End Sub

        Friend Sub ResetPlaybackPitch()
            SetPlaybackPitchRate(1, True)
        End Sub

        Friend Sub StartFastForwardRate()
            Try
                ' The current rate and pitch are saved before the unclamped 2x is applied, so
                ' StopFastForwardRate can return to them. A repeated call while fast-forward is
                ' active keeps the values saved by the first call.
                If Not blFastForward Then
                    dblOldPlaybackRate = dblPlaybackRate
                    dblOldPlaybackPitch = dblPlaybackPitchRate
                    blFastForward = True
                End If
                SetPlaybackRate(2, False)

                SetPlaybackPitchRate(2, False)
            Catch ex As Threading.ThreadAbortException
                Throw ex
            Catch ex As Exception
                CvLog.RecordMessage(ex, _
                    "Error occurred while setting fast forward speed.", _
                    "{XX:CHANGE}")
            End Try
        End Sub

        Friend Sub StopFastForwardRate()
            Try
                ' Restoring uses the clamped setters. If the saved rate was itself unclamped, for
                ' example 4 from earlier FastForwardStep calls, it comes back as 1.618.
                SetPlaybackRate(dblOldPlaybackRate, True)
                SetPlaybackPitchRate(dblOldPlaybackPitch, True)
            Catch ex As Threading.ThreadAbortException
                Throw ex
            Catch ex As Exception
                CvLog.RecordMessage(ex, _
                    "Error occurred while stopping fast forward speed.", _
                    "{XX:CHANGE}")
            End Try
        End Sub

        Friend Sub FastForwardStep()
            Try
                ' Each step doubles the current values with no upper bound, for example 2 to 4 to
                ' 8. It does not touch blFastForward, so no values are saved here.
                ' StopFastForwardRate then returns to whatever the last start saved.
                SetPlaybackRate(PlaybackRate * 2, False)
                SetPlaybackPitchRate(PlaybackPitchRate * 2, False)

            Catch ex As Threading.ThreadAbortException
                Throw ex
            Catch ex As Exception
                CvLog.RecordMessage(ex, _
                    "Error occurred while fast forwarding a step.", _
                    "{XX:CHANGE}")
            End Try
        End Sub

        Private Sub FastForward(ByVal dblRate As Double)
            SetPlaybackRate(dblRate, False)
            SetPlaybackPitchRate(dblRate, False)
        End Sub

        Private Sub SetPlaybackRate(ByVal dblNewSpeed As Double, _
            Optional ByVal blLimit As Boolean = True)
            Try
                ' Only the rate setter clears the fast-forward flag; the pitch setter applies the
                ' same band without touching it.
                If blLimit Then
                    blFastForward = False
                    If dblNewSpeed < 0.382 Then
                        dblNewSpeed = 0.382
                    ElseIf dblNewSpeed > 1.618 Then
                        dblNewSpeed = 1.618
                    End If
                End If
                dblPlaybackRate = dblNewSpeed
                ' The event fires on every call, even when the stored value does not change.
                RaiseEvent PlaybackRateChanged(Me, New EventArgs)
            Catch ex As Threading.ThreadAbortException
                Throw ex
            Catch ex As Exception
                CvLog.RecordMessage(ex, _
                    "Error occurred while setting playback speed.", _
                    "{692E15B6-A2C7-425b-AF4C-E3D240B3C88F}")
            End Try
        End Sub

        Private Sub SetPlaybackPitchRate(ByVal dblNewPitchRate As Double, _
            Optional ByVal blLimit As Boolean = True)
            Try
                If blLimit Then
                    ' For example, 0.1 becomes 0.382 and 3 becomes 1.618 when limiting is on; with
                    ' limiting off any value, including zero or a negative number, is stored as
                    ' given.
                    If dblNewPitchRate < 0.382 Then
                        dblNewPitchRate = 0.382
                    ElseIf dblNewPitchRate > 1.618 Then
                        dblNewPitchRate = 1.618
                    End If
                End If
                dblPlaybackPitchRate = dblNewPitchRate
                RaiseEvent PlaybackPitchChanged(Me, New EventArgs)
            Catch ex As Threading.ThreadAbortException
                Throw ex
            Catch ex As Exception
                CvLog.RecordMessage(ex, _
                    "Error occurred while setting playback sound pitch rate." & _
                    vbCrLf & "Rate: " & dblNewPitchRate, _
                    "{60359494-CB98-4e15-8A5A-317F2DF35A35}")
            End Try
        End Sub
    End Class

    Private cntPlaybackSpeed As PlaybackSpeed
    Private cntNaviSpeed As NavigationSpeed

    ''' <summary>
    ''' The setter can replace the instance. Reset and any code reading this property act on
    ''' whichever instance is currently held.
    ''' </summary>
    Friend Property NaviSpeed() As NavigationSpeed
        Get
            Return cntNaviSpeed
        End Get
        Set(ByVal value As NavigationSpeed)
            cntNaviSpeed = value
        End Set
    End Property

    Friend Property PlaySpeed() As PlaybackSpeed
        Get
            Return cntPlaybackSpeed
        End Get
        Set(ByVal value As PlaybackSpeed)
            cntPlaybackSpeed = value
        End Set
    End Property

    ''' <summary>
    ''' Both parts are created here, so they start with their field defaults and no events are
    ''' raised.
    ''' </summary>
    Friend Sub New()
        cntPlaybackSpeed = New PlaybackSpeed
        cntNaviSpeed = New NavigationSpeed
    End Sub

    ''' <summary>
    ''' Playback settings are reset before navigation settings; each part raises its own change
    ''' events in that order.
    ''' </summary>
    Friend Sub Reset()
        cntPlaybackSpeed.Reset()
        cntNaviSpeed.Reset()
    End Sub

End Class
End Namespace
