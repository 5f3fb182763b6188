' Hosts the edit form for one tiposgestionsiniestros record together with a rich-text document
' that is stored as a linked ficheros row. ObtieneBD creates the entity context held in bd, and
' every other method that queries or adds entities relies on it having run first.
' EstableceDCPrincipal either builds a blank record or loads the one keyed by _idTipoSiniestro and
' opens its stored file in recEditor. Before saving, the editor contents are written back as
' OpenXml bytes; after saving, the new key is kept so later reloads fetch the same record.
' Changing the recipient field replaces the editor text with a matching template.
Imports bdGestionSeltefen
Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports tsWPF
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Docking
Imports System.Windows.Controls
Imports System.Data.Entity
Imports DevExpress.Xpf.Editors
Imports DevExpress.Mvvm.Native
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.Commands
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.RichEdit.UI
Imports DevExpress.Office.Utils

Public Class ucTipoGestionSiniestro
    Inherits tsUserControl
    ''' <summary>
    ''' Shared context: records loaded, files created in AntesGuardar and lookups all come from this
    ''' one instance, so one save persists them together.
    ''' </summary>
    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Nothing here means the form works on a new record; DespuesGuardar fills it in once the
    ''' record has a key.
    ''' </summary>
    Friend _idTipoSiniestro As Integer?

    Sub New(Optional idTipoSiniestro As Integer? = Nothing)
        InitializeComponent()
        _idTipoSiniestro = idTipoSiniestro
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "TipoGestionSiniestro"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Tipo Gestion Siniestro"
        End Get
    End Property


    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "tiposgestionsiniestros"
        End Get
    End Property


    ''' <summary>
    ''' Both combos list enumeraciones filtered by their group code; ToList runs the query once, so
    ''' later changes to the table are not seen until this runs again.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

        cbClase.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "TGS-CLASE").ToList
        cbDestinatario.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "TGS-DEST").ToList

    End Sub

    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Tipo Gestión Siniestro"
    End Sub

    Public Overrides Sub Cargado()
        Me.Tipo_ucControlBusqueda = GetType(ucTiposGestionSiniestros)
    End Sub

    ''' <summary>
    ''' The editor is emptied first so a new record, or one without a file, never shows the previous
    ''' document. First throws when no row has the stored key.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion

        Dim res As tsWPF.Comun.EstadosAplicacion
        Dim dc As tiposgestionsiniestros

        recEditor.CreateNewDocument(False)
        If FuerzaNuevo OrElse Not _idTipoSiniestro.HasValue Then
            dc = New tiposgestionsiniestros
            res = Comun.EstadosAplicacion.Nuevo
        Else
            Dim idTipo As Integer = _idTipoSiniestro.Value
            dc = bd.tiposgestionsiniestros.First(Function(x) x.idTipoGestionSiniestro = idTipo)
            ' Only records with a linked file have a saved document; otherwise the editor stays as
            ' the empty document created above.
            If dc.idFichero.HasValue Then
                recEditor.LoadDocument(New IO.MemoryStream(dc.ficheros.Fichero), DevExpress.XtraRichEdit.DocumentFormat.OpenXml)
            End If
            res = Comun.EstadosAplicacion.Modificando
        End If

        Me.DataContext = dc
        Return res

    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)

        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Return Utilidades.ObtienePermisos(bd, "AP.SINIESTROS-SG", Utilidades.dsc.idUsuario)
    End Function


    ''' <summary>
    ''' Runs only while TienePlantilla is set; when it is cleared, any existing linked file is left
    ''' as it is.
    ''' </summary>
    Private Sub ucTipoGestionSiniestro_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, OpcionGuardado As Integer) Handles Me.AntesGuardar
        Dim dc = DirectCast(Me.DataContext, tiposgestionsiniestros)

        If dc.TienePlantilla Then
            Dim oFichero As ficheros
            If Not dc.idFichero.HasValue Then
                oFichero = New ficheros
                oFichero.Descripcion = dc.Descripcion
                ' First throws if no enumeration has this code, which stops the save.
                oFichero.idTipo = bd.enumeraciones.First(Function(x) x.Codigo = "TIPFIC.TGS").idEnumeracion
                oFichero.NombreFichero = dc.Descripcion & ".odt" 'si en un futuro se utilizan mas tipos, marcar la extension en BD
                oFichero.Fecha = Now
                ' Setting the navigation and adding the entity to the set lets the new file row be
                ' inserted and linked in the same save as the record.
                dc.ficheros = oFichero
                bd.ficheros.AddObject(oFichero)
            Else
                oFichero = dc.ficheros
            End If

            Dim Strm As New IO.MemoryStream
            ' OpenXml is the same format EstableceDCPrincipal uses to reload these bytes.
            recEditor.SaveDocument(Strm, DevExpress.XtraRichEdit.DocumentFormat.OpenXml)
            oFichero.Fichero = Strm.ToArray

        End If

    End Sub

    ''' <summary>
    ''' Any exception in here is caught and ignored, so a failed lookup leaves the editor unchanged.
    ''' </summary>
    Private Sub ucTipoGestionSiniestro_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles Me.CampoActualizado
        Try
            ' Late-bound access through sender; a sender without these members throws and lands in
            ' the empty Catch.
            Dim oPropiedad = DirectCast(sender.parent.propiedadests, tsWPF.PropiedadesTS)
            If Not oPropiedad Is Nothing Then
                Dim dc = DirectCast(Me.DataContext, tiposgestionsiniestros)
                Select Case oPropiedad.NombreCampo.ToLower
                    Case "iddestinatario"
                        ' Matching is case-sensitive, so "TGS-DEST.compania" must match in that
                        ' exact case. Each recipient code loads one template row by its own code,
                        ' and a code not listed here leaves the document untouched.
                        Select Case bd.enumeraciones.First(Function(x) x.idEnumeracion = dc.idDestinatario).Codigo
                            Case "TGS-DEST.AGENTE"
                                recEditor.LoadDocument(New IO.MemoryStream(bd.plantillas.First(Function(x) x.Codigo = "TSG-DEST.AGENTE").Plantilla), DevExpress.XtraRichEdit.DocumentFormat.OpenXml)
                            Case "TGS-DEST.CONTRARIO"
                                recEditor.LoadDocument(New IO.MemoryStream(bd.plantillas.First(Function(x) x.Codigo = "TSG-DEST.CONTRARIO").Plantilla), DevExpress.XtraRichEdit.DocumentFormat.OpenXml)
                            Case "TGS-DEST.TOMADOR"
                                recEditor.LoadDocument(New IO.MemoryStream(bd.plantillas.First(Function(x) x.Codigo = "TSG-DEST.TOMADOR").Plantilla), DevExpress.XtraRichEdit.DocumentFormat.OpenXml)
                            Case "TGS-DEST.compania"
                                recEditor.LoadDocument(New IO.MemoryStream(bd.plantillas.First(Function(x) x.Codigo = "TSG-DEST.compania").Plantilla), DevExpress.XtraRichEdit.DocumentFormat.OpenXml)
                            Case "TGS-DEST.TALLER"
                                recEditor.LoadDocument(New IO.MemoryStream(bd.plantillas.First(Function(x) x.Codigo = "TSG-DEST.TALLER").Plantilla), DevExpress.XtraRichEdit.DocumentFormat.OpenXml)
                        End Select


                End Select
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub ucTipoGestionSiniestro_EstadoCambiado(EstadoAnterior As tsWPF.Comun.EstadosAplicacion, EstadoNuevo As tsWPF.Comun.EstadosAplicacion) Handles Me.EstadoCambiado
        Select Case EstadoNuevo
            Case Comun.EstadosAplicacion.Modificando

        End Select
    End Sub


    ''' <summary>
    ''' Gives the mail-merge options an empty typed list as data source; no rows are added to it
    ''' here.
    ''' </summary>
    Private Sub CargarDatosMailMerge()
        Dim dataSource As New List(Of CombinacionCorrespondencia.CombinacionCorrespondenciaSiniestros)
        recEditor.Options.MailMerge.DataSource = dataSource
    End Sub

    Private Sub recEditor_Loaded(sender As Object, e As RoutedEventArgs) Handles recEditor.Loaded
        CargarDatosMailMerge()
    End Sub

    ''' <summary>
    ''' With the key stored, a later EstableceDCPrincipal call without FuerzaNuevo reloads this
    ''' record instead of starting a new one.
    ''' </summary>
    Private Sub ucTipoGestionSiniestro_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        Dim dc = DirectCast(Me.DataContext, tiposgestionsiniestros)
        _idTipoSiniestro = dc.idTipoGestionSiniestro
    End Sub
End Class
