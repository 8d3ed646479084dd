Partial Class LibraryMain

    

End Class
