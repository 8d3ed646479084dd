' Models one MARC 21 record as a leader string plus separate lists of control fields and data
' fields. returnRecordElement assembles a record element in the caller's XmlDocument, and
' Collection calls it for each stored record.
Imports System.Xml

Public Class Record

    Dim controlFieldList As ArrayList
    Dim dataFieldList As ArrayList
    Dim leaderValue As String

    'Function to add a control field
    Sub addControlField(ByVal insertControlField As ControlField)

        controlFieldList.Add(insertControlField)

    End Sub

    'Function to add a data field
    Sub addDataField(ByVal insertDataField As DataField)

        dataFieldList.Add(insertDataField)

    End Sub

    'Record constructor
    Sub New(ByVal leaderValue As String)

        controlFieldList = New ArrayList
        dataFieldList = New ArrayList
        Me.leaderValue = leaderValue

    End Sub

    'Return XML
    Function returnRecordElement(ByRef doc As System.Xml.XmlDocument) As XmlElement

        Dim recordElem As XmlElement = doc.CreateElement("record", "http://www.loc.gov/MARC21/slim")
        Dim leaderElem As XmlElement = doc.CreateElement("leader", "http://www.loc.gov/MARC21/slim")
        Dim currentControlField As ControlField
        Dim currentDataField As DataField

        ' The leader always comes first, ahead of every field.
        leaderElem.AppendChild(doc.CreateTextNode(leaderValue))
        recordElem.AppendChild(leaderElem)

        ' All control fields are written before any data field, however calls to addControlField
        ' and addDataField were interleaved; within each list, insertion order holds.
        For Each currentControlField In controlFieldList

            recordElem.AppendChild(currentControlField.returnControlFieldElement(doc))

        Next

        For Each currentDataField In dataFieldList

            recordElem.AppendChild(currentDataField.returnDatafieldElement(doc))

        Next

        returnRecordElement = recordElem

    End Function

End Class
