Imports System.Configuration
Imports System.Xml
Imports CalbeVex

Namespace OBLETRA.Configuration
    ''' <summary>
    ''' Subclasses name a type, and the configuration section is deserialized into it, with the
    ''' section's tag used as the root name.
    ''' </summary>
    Public MustInherit Class XmlSerializerConfigurationSectionHandler
        Implements IConfigurationSectionHandler

        Public MustOverride ReadOnly Property ConfigurationType() As Type

        Public Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal section As System.Xml.XmlNode) As Object Implements System.Configuration.IConfigurationSectionHandler.Create
            ' Throws InvalidCastException if the section node is not an element; parent and
            ' configContext are ignored.
            Dim element As XmlElement = CType(section, XmlElement)
            Return XmlSerializeHelper.Deserialize(ConfigurationType, element)
        End Function

    End Class

    ''' <summary>
    ''' Hands back the raw section node unchanged, leaving all parsing to the caller.
    ''' </summary>
    Public Class XmlElementConfigurationSectionHandler
        Implements IConfigurationSectionHandler

        Public Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal section As XmlNode) As Object Implements System.Configuration.IConfigurationSectionHandler.Create
            Return section
        End Function

    End Class

End Namespace
