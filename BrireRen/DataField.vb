' Represents one MARC 21 data field: a tag, two indicator strings and an ordered list of SubField
' objects. Record calls returnDatafieldElement, which writes the tag and indicators as attributes.
' It then appends each subfield element, all built in the caller's XmlDocument so they can be
' attached directly.
Imports System.Xml

Public Class DataField

    'Array list
    Dim subFieldList As ArrayList

    'Function to add a subfield
    Sub addSubField(ByVal insertSubField As SubField)

        subFieldList.Add(insertSubField)

    End Sub

    'Constructor
    Sub New(ByVal tag As String, ByVal indicator1 As String, ByVal indicator2 As String)

        subFieldList = New ArrayList
        Me.indicator1 = indicator1
        Me.indicator2 = indicator2
        Me.tag = tag

    End Sub

    'Return XML
    Function returnDatafieldElement(ByRef doc As System.Xml.XmlDocument) As XmlElement

        Dim dataFieldElem As XmlElement
        Dim currentSubField As SubField

        dataFieldElem = doc.CreateElement("datafield", "http://www.loc.gov/MARC21/slim")

        Dim tagAttr As XmlAttribute = doc.CreateAttribute("tag")
        tagAttr.Value = tag
        dataFieldElem.Attributes.Append(tagAttr)

        Dim ind1Attr As XmlAttribute = doc.CreateAttribute("ind1")
        ind1Attr.Value = indicator1
        dataFieldElem.Attributes.Append(ind1Attr)

        Dim ind2Attr As XmlAttribute = doc.CreateAttribute("ind2")
        ind2Attr.Value = indicator2
        dataFieldElem.Attributes.Append(ind2Attr)

        ' Subfields appear in the order addSubField was called; with none, the element carries
        ' only its attributes.
        For Each currentSubField In subFieldList

            dataFieldElem.AppendChild(currentSubField.returnsubfieldElement(doc))

        Next

        returnDatafieldElement = dataFieldElem

    End Function

    Dim indicator1 As String
    Dim indicator2 As String
    Dim tag As String

End Class
