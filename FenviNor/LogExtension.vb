' Builds a multi-line text dump of an exception for logging. It writes the fixed Exception members
' first, then each public parameterless property that a derived exception type adds, then the
' inner exception chain recursively, indenting each level by one more tab.
Imports System.Reflection
Imports System.Runtime.CompilerServices

Module LogExtension

    <Extension()>
    Function ToDetailString(ex As Exception) As String
        ' Starts at depth zero, so top-level lines get no tab.
        Return ToDetailString(ex, 0)
    End Function

    Private Function ToDetailString(ex As Exception, indentNumber As Integer) As String
        Dim returnStr As String = String.Empty
        returnStr = WriteIndent(returnStr, indentNumber)
        returnStr = String.Format("{0}Type: {1}{2}", returnStr, ex.GetType().ToString(), vbNewLine)

        returnStr = WriteIndent(returnStr, indentNumber)
        returnStr = String.Format("{0}Message: {1}{2}", returnStr, ex.Message, vbNewLine)

        returnStr = WriteIndent(returnStr, indentNumber)
        returnStr = String.Format("{0}Source: {1}{2}", returnStr, ex.Source, vbNewLine)

        returnStr = WriteIndent(returnStr, indentNumber)
        returnStr = String.Format("{0}TargetSite: {1}{2}", returnStr, ex.TargetSite, vbNewLine)

        returnStr = WriteIndent(returnStr, indentNumber)
        returnStr = String.Format("{0}StackTrace: {1}{2}", returnStr, ex.StackTrace, vbNewLine)

        returnStr = WriteIndent(returnStr, indentNumber)
        returnStr = String.Format("{0}HelpLink: {1}{2}", returnStr, ex.HelpLink, vbNewLine)

        ' Leaves out properties declared on Exception itself, which are already written above, and
        ' indexers, which GetValue cannot read without index arguments.
        For Each info As PropertyInfo In ex.GetType().GetProperties().Where(
                Function(prop) prop.DeclaringType IsNot GetType(Exception) AndAlso prop.GetIndexParameters().Length = 0).Select(
                Function(prop) prop)
            Dim value As Object = info.GetValue(ex, Nothing)
            ' Writes null as text so that ToString below does not fail.
            If value Is Nothing Then
                value = "null"
            End If
            returnStr = WriteIndent(returnStr, indentNumber)
            returnStr = String.Format("{0}{1}: {2}{3}", returnStr, info.Name, value.ToString(), vbNewLine)
        Next

        If ex.InnerException IsNot Nothing Then
            returnStr = WriteIndent(returnStr, indentNumber)
            returnStr = String.Format("{0}InnerException{1}", returnStr, vbNewLine)
            ' Recurses one level deeper: the inner exception's lines start with one tab, and its
            ' own inner exception's lines with two.
            returnStr = String.Format("{0}{1}", returnStr, ToDetailString(ex.InnerException, indentNumber + 1))
        End If

        Return returnStr
    End Function

    Private Function WriteIndent(content As String, indentNumber As Integer) As String
        ' With indentNumber zero or negative the loop never runs, and content is returned
        ' unchanged.
        For i = 0 To indentNumber - 1
            content &= vbTab
        Next
        Return content
    End Function

End Module
