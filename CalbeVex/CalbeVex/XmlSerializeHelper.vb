Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.IO
Imports System.Collections.Generic

Namespace CalbeVex
    ''' <summary>
    ''' Shared helpers that turn objects into XmlElement nodes and back with XmlSerializer, naming
    ''' the root after the element involved.
    ''' </summary>
    Public Class XmlSerializeHelper

        ''' <summary>
        ''' The constructor is private and every member is Shared, so no instance can be created
        ''' from outside the class.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Serializers keyed by type and root name, shared by all callers and guarded by SyncLock
        ''' on the dictionary itself.
        ''' </summary>
        Private Shared ReadOnly serializerCache As New Dictionary(Of String, XmlSerializer)()

        Private Shared Function GetSerializer(ByVal t As Type, ByVal rootName As String) As XmlSerializer
            ' The NUL separator keeps the type name and the root name from running together into
            ' one ambiguous key.
            Dim key As String = t.AssemblyQualifiedName & vbNullChar & rootName
            SyncLock serializerCache
                Dim s As XmlSerializer = Nothing
                If Not serializerCache.TryGetValue(key, s) Then
                    ' Each distinct key gets one serializer, built on first use and reused by
                    ' every later call.
                    s = New XmlSerializer(t, New XmlRootAttribute(rootName))
                    serializerCache(key) = s
                End If
                Return s
            End SyncLock
        End Function

        Public Shared Function Deserialize(ByVal t As Type, ByVal element As XmlElement) As Object
            ' The root name is the element's own tag, so an element named settings is read by a
            ' serializer whose root is settings.
            Dim s As XmlSerializer = GetSerializer(t, element.Name)
            Dim reader As New XmlNodeReader(element)
            Return s.Deserialize(reader)
        End Function

        Public Shared Function Serialize(ByVal o As Object, ByVal doc As XmlDocument, Optional ByVal elementName As String = Nothing) As XmlElement
            Dim s As XmlSerializer
            ' With no name given, the type's default root is used and a new serializer is built on
            ' each call, outside the cache.
            If Not elementName Is Nothing AndAlso elementName <> String.Empty Then
                s = GetSerializer(o.GetType(), elementName)
            Else
                s = New XmlSerializer(o.GetType())
            End If
            Dim xmlStream As New MemoryStream()
            s.Serialize(xmlStream, o)
            xmlStream.Position = 0

            Dim reader As New StreamReader(xmlStream)
            Dim xmlString As String = reader.ReadToEnd()
            reader.Close()

            Dim theDoc As New XmlDocument()
            theDoc.LoadXml(xmlString)
            ' Drops the xsd and xsi namespace declarations that the serializer writes on the root.
            theDoc.DocumentElement.RemoveAttribute("xmlns:xsd")
            theDoc.DocumentElement.RemoveAttribute("xmlns:xsi")
            ' Parsing through a temporary element created by doc makes the result belong to doc;
            ' it is returned still parented by that element, not placed in doc's tree.
            Dim element As XmlElement = doc.CreateElement("outer")
            element.InnerXml = theDoc.DocumentElement.OuterXml
            Return CType(element.ChildNodes(0), XmlElement)
        End Function


    End Class

End Namespace
