' Stand-in for PKICOAS.TSException: the exception the screens throw for a validation failure, with a message for the
' user and a code such as "ERROR_SIMPLE.CODIGOPOSTAL_INCORRECTO" (kept in Data("Codigo")).
Namespace PKICOAS
    Public Class TSException
        Inherits Exception

        Public Sub New(Mensaje As String, Codigo As String, Interna As Exception)
            MyBase.New(Mensaje, Interna)
            Data("Codigo") = Codigo
        End Sub
    End Class
End Namespace
