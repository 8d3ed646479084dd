Imports ElvaRia.Library.Components

Partial Class LibraryMain

End Class
