''' <summary>
''' Form_PICK_INST_U declares no fields, methods or event handlers of its own.
''' </summary>
Public Class Form_PICK_INST_U

End Class
