' Combines several IAssertor checks under one logical condition. Assert picks an and, or or not
' evaluation from the Condition string, and each runs over the children copied at construction. A
' child signals failure by throwing. When Message is set, it replaces the children's failure text
' in the AssertFailedException that is thrown.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections


Public Class CompoundAssertor
    Implements IAssertor

    Private _assertors() As IAssertor
    Private _condition As String
    Private _message As String

    Public Sub New(assertors() As IAssertor)
        ' The array is cloned, so later changes to the caller's array do not change the children;
        ' a Nothing argument throws here.
        Me._assertors = CType(assertors.Clone, IAssertor())
    End Sub

    Public Property Condition() As String
        Get
            Return Me._condition
        End Get
        Set
            If Not Object.Equals(Me._condition, Value) Then
                Me._condition = Value
            End If
        End Set
    End Property

    Public Property Message() As String
        Get
            Return Me._message
        End Get
        Set
            If Not Object.Equals(Me._message, Value) Then
                Me._message = Value
            End If
        End Set
    End Property

    Public Sub Assert(context As Hashtable, services As IServiceProvider) Implements IAssertor.Assert
        ' A value matching none of the three cases, Nothing included, checks nothing, so Assert
        ' returns and the assertion passes.
        Select Case Condition
            Case "and"
                AssertAnd(context, services)
            Case "or"
                AssertOr(context, services)
            Case "not"
                AssertNot(context, services)
        End Select
    End Sub

    Public Sub AssertAnd(context As Hashtable, services As IServiceProvider)
        For Each asserotr As IAssertor In _assertors
            Try
                asserotr.Assert(context, services)
            Catch ex As Exception
                ' The first failing child ends the loop; when Message is set, the child's
                ' exception becomes the inner exception.
                If Me.Message IsNot Nothing Then
                    Throw New AssertFailedException(Me.Message, ex)
                Else
                    Throw ex
                End If
            End Try
        Next
    End Sub

    Public Sub AssertOr(context As Hashtable, services As IServiceProvider)
        Dim msg As String = String.Empty
        ' Returns at the first child that passes; otherwise each failure message is collected on
        ' its own line, e.g. children failing with A and B give "A" CRLF "B" CRLF.
        For Each asserotr As IAssertor In _assertors
            Try
                asserotr.Assert(context, services)
                Return
            Catch ex As Exception
                msg += ex.Message & vbCrLf
            End Try
        Next

        ' With no children the loop adds nothing, so an empty or-compound always fails, with an
        ' empty text unless Message is set.
        If Me.Message IsNot Nothing Then
            msg = Me.Message
        End If
        Throw New AssertFailedException(msg)
    End Sub

    Public Sub AssertNot(context As Hashtable, services As IServiceProvider)
        If _assertors.Length <> 1 Then
            Throw New AssertFailedException("CompoundAssertor with not condition must has only one child")
        End If
        ' The child's failure counts as success here; if the child passes, the throw below uses
        ' Message, which may be Nothing.
        Try
            _assertors(0).Assert(context, services)
        Catch ex As Exception
            Return
        End Try
        Throw New AssertFailedException(Me.Message)
    End Sub
End Class
