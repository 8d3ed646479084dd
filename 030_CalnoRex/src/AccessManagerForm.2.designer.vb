Partial Class AccessManagerForm
    Inherits System.Windows.Forms.Form

End Class
