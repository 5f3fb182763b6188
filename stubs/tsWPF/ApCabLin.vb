' Stand-in for tsWPF (the maker's WPF framework): ApCabLin / ApLineas, the openers of header-lines and lines screens,
' their interfaces and the delegates the program hands to every opener (help, grid layouts, unhandled errors).
Imports DevExpress.Xpf.Docking

Namespace tsWPF
    Public Interface IApCabLin
    End Interface

    Public Interface IApLineas
    End Interface

    Public Class ApCabLin
        Public Delegate Sub Ayuda(Aplicacion As Object)
        ' Grid layouts: get, save, save as, new, delete the layout CodigoAplicacion of the user.
        Public Delegate Function Diseño(bd As Object, Operacion As OperacionDiseñoEnum, CodigoAplicacion As String, ByRef DescripcionDiseño As String, ByRef TodosUsuarios As Boolean, DiseñoActual() As Byte) As Byte()
        Public Delegate Sub ErrorNoControlado(Aplicacion As ApCabLin, ex As Exception)

        Public Property uc As Object

        Public Shared Function AbrirUcCL(Aplicacion As Object, DocumentGroup As DocumentGroup, TagsApARefrescar() As String, dcfg As tsl5.Datos.DatosConfiguracionCliente, dcn As tsl5.Datos.DatosConexionCliente, NumeroBD As Integer, dsc As tsl5.Datos.DatosSesionCliente, OtrosParametros As String, ValorCampoIndice As Object, SoloUnNuevo As Boolean, FuncionAyuda As Ayuda, FuncionDiseño As Diseño, FuncionError As ErrorNoControlado) As ApCabLin
            Dim ap As New ApCabLin With {.uc = Aplicacion}
            Abre(Aplicacion, DocumentGroup, FuncionAyuda, FuncionDiseño, Sub(u, ex) If FuncionError IsNot Nothing Then FuncionError(ap, ex), OtrosParametros, ValorCampoIndice)
            Return ap
        End Function

        Friend Shared Sub Abre(Aplicacion As Object, DocumentGroup As DocumentGroup, FuncionAyuda As Ayuda, FuncionDiseño As Diseño, FuncionError As tsUserControl.ErrorNoControlado, OtrosParametros As String, ValorCampoIndice As Object)
            Dim u = TryCast(Aplicacion, tsUserControl)
            If u Is Nothing Then Throw New ArgumentException("La aplicación no es un tsUserControl: " & If(Aplicacion Is Nothing, "Nothing", Aplicacion.GetType.FullName))
            u.AbreAplicacionEnPestaña(DocumentGroup, FuncionAyuda, FuncionDiseño, FuncionError, OtrosParametros, ValorCampoIndice, True)
        End Sub
    End Class

    Public Class ApLineas
        Public Delegate Sub ErrorNoControlado(Aplicacion As ApLineas, ex As Exception)

        Public Property uc As Object

        Public Shared Function AbrirUcL(Aplicacion As Object, DocumentGroup As DocumentGroup, dcfg As tsl5.Datos.DatosConfiguracionCliente, dcn As tsl5.Datos.DatosConexionCliente, dsc As tsl5.Datos.DatosSesionCliente, OtrosParametros As String, EditarEnDobleClick As Boolean, FuncionAyuda As ApCabLin.Ayuda, FuncionDiseño As ApCabLin.Diseño, FuncionError As ErrorNoControlado, ValorCampoIndice As Object) As ApLineas
            Dim ap As New ApLineas With {.uc = Aplicacion}
            ApCabLin.Abre(Aplicacion, DocumentGroup, FuncionAyuda, FuncionDiseño, Sub(u, ex) If FuncionError IsNot Nothing Then FuncionError(ap, ex), OtrosParametros, ValorCampoIndice)
            Return ap
        End Function
    End Class
End Namespace
