' Builds a color scheme from text stored as a resource in this assembly, rereading it and creating
' a new scheme on every access.
Imports ElvaRia.Base

Partial Public NotInheritable Class Settings
	
#Region "Custom color scheme"

	Public Shared ReadOnly Property CustomColorScheme As colorScheme
		Get
			Const resourceName As String = "DorvoVel.default.ElvaRiaColorScheme.cvcc"

			' The resource name must match an embedded resource in the assembly that contains this
			' property.
			Dim lbData As String = CvXml.GetResourceAsString(System.Reflection.Assembly.GetExecutingAssembly(), resourceName)

			Return New colorScheme(lbData)
		End Get
	End Property
#End Region

End Class
