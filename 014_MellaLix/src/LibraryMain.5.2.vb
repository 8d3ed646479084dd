Imports ElvaRia.Update


Partial Class LibraryMain
End Class
