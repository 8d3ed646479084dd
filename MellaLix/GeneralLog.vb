' Names the general logger's shared log category "Publisher".
Imports FenviNor.Log

Public Class GeneralLog
    Inherits LoggerManager(Of GeneralLogger)

    Shared Sub New()
        CategoryName = "Publisher"
    End Sub

End Class
