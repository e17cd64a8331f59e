Namespace Album_Fotos
' The form that Form2 opens when it closes.
Public Class Form3
    Inherits System.Windows.Forms.Form
End Class

Public Module Formularios
    ' The form opened last, kept at module level so that it outlives the form that opened it.
    Public CurrentForm As Form
End Module
End Namespace
