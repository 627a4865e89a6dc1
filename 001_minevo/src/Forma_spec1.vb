Public Class Forma_spec1

End Class
