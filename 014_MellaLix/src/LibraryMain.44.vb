Imports System.Data.SqlClient
Imports ElvaRia.Library.Components
Imports ElvaRia.PlayerComponent
Imports ElvaRia.Data
Imports ElvaRia.Library.Components.Client

Partial Class LibraryMain
End Class
