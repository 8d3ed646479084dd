' Gathers Record objects in insertion order and writes them to one MARC 21 slim XML file. Each
' record builds its own element in the shared XmlDocument. The collection root then gets the
' namespace and schemaLocation attributes before the file is saved.
Imports System.Xml

Public Class Collection

    'Initialize array list
    Dim recordList As ArrayList

    'Function to add a record
    Sub addRecord(ByVal insertRecord As Record)

        recordList.Add(insertRecord)

    End Sub

    'Initialize record list in constructor
    Public Sub New()

        recordList = New ArrayList

    End Sub

    'Output the marcxml
    Sub outputMARCXML(marcxmlfilename As String)

        Dim currentRecord As Record
        Dim doc As XmlDocument = New XmlDocument
        Dim collectionElem As XmlElement
        Dim collectionAttr As XmlAttribute

        collectionElem = doc.AppendChild(doc.CreateElement("collection", "http://www.loc.gov/MARC21/slim"))

        ' Records are written in the order addRecord received them; an empty list still yields a
        ' file with a bare collection root.
        For Each currentRecord In recordList

            collectionElem.AppendChild(currentRecord.returnRecordElement(doc))

        Next

        doc.AppendChild(collectionElem)
        doc.DocumentElement.SetAttribute("xmlns", "http://www.loc.gov/MARC21/slim")

        collectionAttr = doc.CreateAttribute("xsi", "schemaLocation", "http://www.w3.org/2001/XMLSchema-instance")
        collectionAttr.Value = "http://www.loc.gov/MARC21/slim http://www.loc.gov/standards/marcxml/schema/MARC21slim.xsd"
        collectionElem.Attributes.Append(collectionAttr)

        doc.Save(marcxmlfilename)

    End Sub


End Class
