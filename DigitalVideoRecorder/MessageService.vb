' Sends text written through this message box service to the owner form's Log method, without
' calling the base WriteLine.
Imports System
Imports System.Windows.Forms

Imports CaptureAndConvert
Imports CaptureAndConvert.Utilities
Imports ElvaRia.Components.MediaEditor

Public Class MessageService
    Inherits MessageBoxService
    Private _owner As CDVRMultipleCaptureDevices
    Public Sub New(ByVal owner As CDVRMultipleCaptureDevices)
        MyBase.New(owner)
        Me._owner = owner
    End Sub

    Public Overrides Sub WriteLine(ByVal text As String)
        Me._owner.Log(text)
    End Sub
End Class
