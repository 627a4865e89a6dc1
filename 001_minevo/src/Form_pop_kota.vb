''' <summary>
''' Declares the Form_pop_kota class; its body declares no fields, handlers or methods.
''' </summary>
Public Class Form_pop_kota

End Class
