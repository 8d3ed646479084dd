Imports ElvaRia.Components.CommonFolder

Partial Public Class SearchForm
    Inherits System.Windows.Forms.Form
    Implements System.IServiceProvider

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents fields let Handles clauses elsewhere in the class bind to these controls.
    ''' Assigning a new control to one of them moves its handlers to the new instance.
    ''' </summary>
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents audienceTogglePanel As System.Windows.Forms.Panel
    Friend WithEvents AudienceDashLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' This and audienceToComboBox bound the audience age range filter, with the dash label between
    ''' them.
    ''' </summary>
    Friend WithEvents audienceFromComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents audienceToComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents sourceLabel As System.Windows.Forms.Label
    Friend WithEvents publisherLabel As System.Windows.Forms.Label
    Friend WithEvents ratingLabel As System.Windows.Forms.Label
    Friend WithEvents chkSeriesTitle As System.Windows.Forms.CheckBox
    Friend WithEvents Label17 As System.Windows.Forms.Label

    ''' <summary>
    ''' Releases the components container only when called through Dispose rather than a finalizer,
    ''' and only if the designer created one. The base call must run on both paths so the form's
    ''' window handle and child controls are released.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    Private animateOpen As Boolean                  ' To trigger which way the animation should go
    Private libmain As LibraryMain
    ''' <summary>
    ''' ArrayList stores Object, so values read back need a cast to their real type.
    ''' </summary>
    Private resultIDs As ArrayList                  ' ArrayList to store the ID with its relative node
    ''' <summary>
    ''' Declared without bounds, so it is Nothing until assigned or ReDim'd, and indexing it before
    ''' then throws NullReferenceException.
    ''' </summary>
    Private columnSortSetting() As String
    ''' <summary>
    ''' Keys are IFolder instances, so lookups rely on that type's equality. Add with a key already
    ''' present throws ArgumentException, and reading an absent key throws KeyNotFoundException, so
    ''' check with ContainsKey or TryGetValue first.
    ''' </summary>
    Private workingItems As Dictionary(Of IFolder, CLK())    ' To store the current working items

    Private updateLock As Integer

    ''' <summary>
    ''' Holds services for this form, which implements IServiceProvider. The field starts as Nothing
    ''' until assigned.
    ''' </summary>
    Private services As System.ComponentModel.Design.ServiceContainer

End Class
