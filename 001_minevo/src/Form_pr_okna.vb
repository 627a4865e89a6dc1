''' <summary>
''' Declares the Form_pr_okna class; its body declares no fields, handlers or methods.
''' </summary>
Public Class Form_pr_okna

End Class
