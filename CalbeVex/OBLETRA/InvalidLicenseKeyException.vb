' Exception for a failed license check, carrying a fixed activation message.
Namespace OBLETRA
<Serializable()> _
Public Class InvalidLicenseKeyException
	Inherits System.Exception

	Public Sub New()
		MyBase.New("Invalid license key detected. Please use ElvaRia 24-7 Activator to activate this service.")
	End Sub
End Class
End Namespace
