' Holds one tag and text value and turns them into a MARC 21 slim controlfield element, which
' Record calls when building its XML.
Imports System.Xml

Public Class ControlField

    Dim tagvalue As String
    Dim value As String

    'Constructor
    Sub New(ByVal tagvalue As String, ByVal value As String)

        Me.tagvalue = tagvalue
        Me.value = value

    End Sub

    'Return XML
    Function returnControlFieldElement(ByRef doc As System.Xml.XmlDocument) As XmlElement

        Dim controlFieldElem As XmlElement = doc.CreateElement("controlfield", "http://www.loc.gov/MARC21/slim")

        ' Created with no namespace, so it serializes as a plain tag attribute.
        Dim tagAttr As XmlAttribute = doc.CreateAttribute("tag")
        tagAttr.Value = tagvalue
        controlFieldElem.Attributes.Append(tagAttr)
        controlFieldElem.AppendChild(doc.CreateTextNode(value))
        returnControlFieldElement = controlFieldElem

    End Function

End Class
