Option Strict On
Option Explicit On


Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub
#End If
#End Region

        Public Shared ReadOnly Property [Default]() As MySettings
            Get

#If _MyType = "WindowsForms" Then
                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute()>
        Public Property OpenedMovies() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("OpenedMovies"), Global.System.Collections.Specialized.StringCollection)
            End Get
            Set
                Me("OpenedMovies") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute()>
        Public Property OpenedMovieSubtitleFiles() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("OpenedMovieSubtitleFiles"), Global.System.Collections.Specialized.StringCollection)
            End Get
            Set
                Me("OpenedMovieSubtitleFiles") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("30000000")>
        Public Property PlaybackNavigationSpeed() As Long
            Get
                Return CType(Me("PlaybackNavigationSpeed"), Long)
            End Get
            Set
                Me("PlaybackNavigationSpeed") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("10")>
        Public Property PlaybackNavigationSpeedScale() As Integer
            Get
                Return CType(Me("PlaybackNavigationSpeedScale"), Integer)
            End Get
            Set
                Me("PlaybackNavigationSpeedScale") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("3")>
        Public Property PlaybackNavigationAccuracy() As Integer
            Get
                Return CType(Me("PlaybackNavigationAccuracy"), Integer)
            End Get
            Set
                Me("PlaybackNavigationAccuracy") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("-300")>
        Public Property InputDelay() As Decimal
            Get
                Return CType(Me("InputDelay"), Decimal)
            End Get
            Set
                Me("InputDelay") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property RepeatPlaybackSelectedSection() As Boolean
            Get
                Return CType(Me("RepeatPlaybackSelectedSection"), Boolean)
            End Get
            Set
                Me("RepeatPlaybackSelectedSection") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property AutoCreateNewSectionAfterAdding() As Boolean
            Get
                Return CType(Me("AutoCreateNewSectionAfterAdding"), Boolean)
            End Get
            Set
                Me("AutoCreateNewSectionAfterAdding") = Value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.DorvoVel.My.MySettings
            Get
                Return Global.DorvoVel.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
