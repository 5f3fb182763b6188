' Edits a single conceptosapuntes record inside a tsUserControl, with the base class calling the
' overrides below. ObtieneBD creates the context kept in bd, which the load step and the
' permission lookup then use. EstableceDCPrincipal puts either a new entity or the stored row into
' ra and DataContext and reports Nuevo or Modificar. The title and record id are built from that
' state. After a save, the saved id is kept so that the next load reads that row back.
Imports tsWPF
Imports System.ComponentModel
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Data

Partial Class ucConceptoApuntes
    Inherits tsUserControl

    Dim bd As gestionseltefenEntities
    Friend _idConcepto As Integer?
    Dim lConceptos As List(Of conceptosapuntes)

    Dim ra As conceptosapuntes
    Overrides Sub Cargado()
        Tipo_ucControlBusqueda = GetType(ucConceptosApuntes)
    End Sub
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Dim Estado As Comun.EstadosAplicacion
        ' A new entity is used when no id was passed to the constructor, or when the caller forces
        ' a new record even though an id exists.
        If FuerzaNuevo OrElse Not _idConcepto.HasValue Then
            ra = New conceptosapuntes
            Estado = Comun.EstadosAplicacion.Nuevo
        Else
            ' First throws if no row has this id, so a stale or deleted id fails here instead of
            ' falling back to a new record.
            ra = (From x In bd.conceptosapuntes Where x.idConcepto = _idConcepto).First
            Estado = Comun.EstadosAplicacion.Modificar
        End If
        DataContext = ra
        Return Estado
    End Function
    Public Overrides Function ObtieneBD() As Object
        ' The context is kept in bd, so EstableceDCPrincipal and ObtienePermisos need this to have
        ' run first.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "conceptosapuntes"
        End Get
    End Property
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = Comun.EstadosAplicacion.Nuevo Then
                Return "Concepto Apuntes.Nuevo"
            Else
                ' For example, idConcepto 7 gives "Concepto Apuntes.7".
                Return "Concepto Apuntes." & CType(DataContext, conceptosapuntes).idConcepto.ToString
            End If

        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Concepto Apuntes"
        End Get
    End Property

    Public Sub New(Optional ByVal idConcepto As Integer? = Nothing)
        InitializeComponent()
        _idConcepto = idConcepto
    End Sub
    Public Overrides Sub EstableceTitulo()
        If Estado = Comun.EstadosAplicacion.Modificar Then
            Dim c As conceptosapuntes = CType(DataContext, conceptosapuntes)
            ' The caption and Tag use Codigo, not the numeric id. For example, Codigo "A1" gives
            ' the caption "Concepto Apuntes A1".
            Me.docpanel.Caption = "Concepto Apuntes " & c.Codigo
            Me.docpanel.Tag = "Concepto Apuntes." & c.Codigo
        Else
            Me.docpanel.Caption = "Concepto Apuntes Nueva"
            Me.docpanel.Tag = "Concepto Apuntes.Nuevo"
        End If

    End Sub
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim p = Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", Utilidades.dsc.idUsuario)
        ' Deletion is switched off whatever the stored permissions for "AP.CONTABILIDAD" allow.
        p.Eliminar = False

        Return p

    End Function

    Private Sub ap_ValidarControl(sender As Object, e As Editors.ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl
        ' Reads the field metadata through late binding on the editor's parent. It is Nothing when
        ' that parent has no such settings.
        Dim ps As PropiedadesTS = CType(CType(sender, Object).parent, Object).propiedadests
        Try
            If ps IsNot Nothing Then
                ' Removes any earlier error stored under the key "validando-" plus the field name.
                ' The Catch builds that same key, so a later pass can clear the error it records.
                ErroresValidacion.EliminaError("validando-" + ps.NombreCampo)
            End If


        Catch ex As Exception
            Dim [Error] As String = "validando-"
            If ps IsNot Nothing Then
                [Error] += ps.NombreCampo
            End If
            ' The error is raised as Critical and the editor is marked invalid, so the value is
            ' not accepted.
            ev = New ErrorValidacion([Error], sender, ex.Message, ex, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)

            e.IsValid = False
        End Try

    End Sub
    Private Sub ap_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        ' ra now holds the id given when it was saved. Keeping that id makes the next
        ' EstableceDCPrincipal reload this row in Modificar instead of starting a new one.
        _idConcepto = ra.idConcepto

    End Sub
    Private Sub ap_EstadoCambiado(EstadoAnterior As Comun.EstadosAplicacion, EstadoNuevo As Comun.EstadosAplicacion) Handles Me.EstadoCambiado
        Select Case EstadoNuevo
            Case Comun.EstadosAplicacion.Modificar
                Dim c As conceptosapuntes = CType(DataContext, conceptosapuntes)
        End Select
    End Sub
End Class
