' Builds boolean logic from ICondition objects: AndCondition and OrCondition evaluate their
' children in array order and stop early, and NotCondition inverts a single child. Each passes the
' same context and services to every child it runs.
Imports System
Imports System.Collections

Imports CaptureAndConvert
Imports CaptureAndConvert.Utilities

Public Class AndCondition
    Implements ICondition
    Private _conditions() As ICondition
    Public Sub New(ByVal conditions() As ICondition)
        If conditions.Length <= 1 Then
            Throw New ArgumentException("And must has least two child conditions")
        End If
        ' The array is cloned, so later changes to the caller's array do not alter the children,
        ' though the child objects are shared.
        Me._conditions = CType(conditions.Clone, ICondition())
    End Sub

    Public Function Execute(ByVal context As Hashtable, ByVal services As IServiceProvider) As Boolean Implements ICondition.Execute
        ' Stops at the first False child, so later children are not run; for children (True,
        ' False, True) only the first two execute.
        For Each c As ICondition In Me._conditions
            Dim result As Boolean = c.Execute(context, services)
            If Not result Then
                Return False
            End If
        Next
        Return True
    End Function
End Class

Public Class OrCondition
    Implements ICondition
    Private _conditions() As ICondition
    Public Sub New(ByVal conditions() As ICondition)
        If conditions.Length <= 1 Then
            Throw New ArgumentException("Or must has least two child conditions")
        End If
        Me._conditions = CType(conditions.Clone, ICondition())
    End Sub

    Public Function Execute(ByVal context As Hashtable, ByVal services As IServiceProvider) As Boolean Implements ICondition.Execute
        For Each c As ICondition In Me._conditions
            Dim result As Boolean = c.Execute(context, services)
            ' Returns at the first True child, and returns False only after every child returned
            ' False.
            If result Then
                Return True
            End If
        Next
        Return False
    End Function
End Class

Public Class NotCondition
    Implements ICondition
    Private _condition As ICondition
    Public Sub New(ByVal conditions() As ICondition)
        ' Exactly one child is required, and only that element is kept.
        If conditions.Length <> 1 Then
            Throw New ArgumentException("Or must has one child conditions")
        End If
        Me._condition = conditions(0)
    End Sub

    Public Function Execute(ByVal context As Hashtable, ByVal services As IServiceProvider) As Boolean Implements ICondition.Execute
        Return Not Me._condition.Execute(context, services)
    End Function
End Class
