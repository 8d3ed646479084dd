' Stores one code and value pair, exposes both via getters, and renders them as a subfield element
' for DataField.
Imports System.Xml

Public Class SubField

    Dim code As String
    Dim value As String

    Sub New(ByVal code As String, ByVal value As String)

        Me.code = code
        Me.value = value

    End Sub

    Function getCode() As String

        getCode = code

    End Function

    Function getValue() As String

        getValue = value

    End Function

    Function returnsubfieldElement(ByRef doc As System.Xml.XmlDocument) As XmlElement

        Dim subfieldElem As XmlElement = doc.CreateElement("subfield", "http://www.loc.gov/MARC21/slim")
        Dim codeAttr As XmlAttribute = doc.CreateAttribute("code")
        codeAttr.Value = code
        subfieldElem.Attributes.Append(codeAttr)
        ' The value goes in as a text node, so characters such as < or & are escaped on save.
        subfieldElem.AppendChild(doc.CreateTextNode(value))
        returnsubfieldElement = subfieldElem

    End Function

End Class
