' Dialog that reads a minutes field and a seconds field, each of which must be all digits. It
' turns them into a TimeSpan that callers read through Value after the dialog closes. It checks
' the fields on construction and again on every edit, so the OK button is enabled only while the
' input forms a usable positive duration.
Imports System.Text.RegularExpressions
Imports ElvaRia.Components.MediaEditor.Controls

Public Class AutoSegmentForm

    Private _decimalRegx As New Regex("^\d+$")

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        EvalValue()

        AutoSelectAllTextBox.Register(MinutesTextBox)
        AutoSelectAllTextBox.Register(SecondsTextBox)
    End Sub


    Private Sub TextBoxTextChanged(ByVal sender As Object, ByVal e As EventArgs) _
            Handles MinutesTextBox.TextChanged, SecondsTextBox.TextChanged
        EvalValue()
    End Sub

    ''' <summary>
    ''' Accepts whole minutes with zero seconds, or seconds from 1 to 59 with any minutes. For
    ''' example, 2 and 0 give 2:00, 0 and 30 give 0:30, and 0 and 0 or 1 and 75 are rejected.
    ''' </summary>
    Private Sub EvalValue()
        Dim isValid As Boolean = False

        If _decimalRegx.IsMatch(MinutesTextBox.Text) AndAlso _
            _decimalRegx.IsMatch(SecondsTextBox.Text) Then
            Dim mm As Integer = Integer.Parse(MinutesTextBox.Text)
            Dim ss As Integer = Integer.Parse(SecondsTextBox.Text)
            If (ss = 0 AndAlso mm > 0) OrElse (0 < ss AndAlso ss < 60) Then
                _value = New TimeSpan(0, mm, ss)
                isValid = True
            End If
        End If
        OKBtn.Enabled = isValid
        ' TimeSpan.MinValue marks invalid input, so a caller can tell it apart from any accepted
        ' duration.
        If Not isValid Then
            _value = TimeSpan.MinValue
        End If
    End Sub

    Private _value As TimeSpan


    Public ReadOnly Property Value() As TimeSpan
        Get
            Return _value
        End Get
    End Property
End Class
