' Handles the buttons of a claim editor whose DataContext is a siniestros record. Selection
' dialogs fill the workshop and opposing-party postal codes, the opposing insurer, the claim
' description and the type of a management row in the gcGestiones grid, and the chosen values are
' written back to the claim or the row only when the dialog is confirmed. The cancel buttons blank
' the temporary postal codes. A policy alert text block is captured when it loads, and
' EstableceAlerta then shows it blinking or hides it according to the policy's notices.
Imports DevExpress.Xpf.Printing
Imports DevExpress.Mvvm.Native
Imports TSWord
Imports DocumentFormat.OpenXml.Drawing.Diagrams
Imports DevExpress.XtraRichEdit
Imports DevExpress.Xpf.Grid
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraReports.UI
Imports System.ComponentModel.DataAnnotations
Imports System.Data.Entity
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports bdGestionSeltefen
Imports TSting.TSUtilidadesExcel
Imports System.Data.Objects.SqlClient.SqlFunctions
Imports tsWPF
Imports DevExpress.Xpf.Charts.Native
Imports System.Windows
Imports System.Windows.Media.Animation

Partial Public Class ucSiniestro
    Inherits tsUserControl

    ''' <summary>
    ''' The municipality and postal code are set together from the same dialog, and the pending
    ''' validation error keyed "validando-" plus the field name taken from the sender's parent
    ''' PropiedadesTS is cleared first.
    ''' </summary>
    Private Sub BeCodigoPostalTaller_DefaultButtonClick(sender As Object, e As RoutedEventArgs) Handles beCodigoPostalTaller.DefaultButtonClick
        Dim siniestro As siniestros = DataContext

        Dim dxwMunicipios As New dxwMunicipios(bd, "")
        If dxwMunicipios.ShowDialog Then
            ErroresValidacion.EliminaError("validando-" & CType(sender.parent.propiedadests, PropiedadesTS).NombreCampo)

            siniestro.CodigoPoblacionTallerTmp = dxwMunicipios.CodigoMunicipio
            siniestro.CodigoPostalTallerTmp = dxwMunicipios.CodigoPostal

        End If
    End Sub

    ''' <summary>
    ''' Only the temporary postal code is blanked; the temporary municipality code is left as it
    ''' was.
    ''' </summary>
    Private Sub BtCancelarCodigoPostalTaller_Click(sender As Object, e As RoutedEventArgs) Handles btCancelarCodigoPostalTaller.Click
        Dim siniestro As siniestros = DataContext
        siniestro.CodigoPostalTallerTmp = ""
    End Sub

    ''' <summary>
    ''' Mirrors the workshop picker, writing the opposing party's temporary municipality and postal
    ''' code instead.
    ''' </summary>
    Private Sub BeCodigoPostalContrario_DefaultButtonClick(sender As Object, e As RoutedEventArgs) Handles beCodigoPostalContrario.DefaultButtonClick
        Dim siniestro As siniestros = DataContext

        Dim dxwMunicipios As New dxwMunicipios(bd, "")
        If dxwMunicipios.ShowDialog Then
            ErroresValidacion.EliminaError("validando-" & CType(sender.parent.propiedadests, PropiedadesTS).NombreCampo)

            siniestro.CodigoPoblacionContrarioTmp = dxwMunicipios.CodigoMunicipio
            siniestro.CodigoPostalContrarioTmp = dxwMunicipios.CodigoPostal

        End If
    End Sub

    Private Sub BtCancelarCodigoPostalContrario_Click(sender As Object, e As RoutedEventArgs) Handles btCancelarCodigoPostalContrario.Click
        Dim siniestro As siniestros = DataContext
        siniestro.CodigoPostalContrarioTmp = ""
    End Sub

    Private Sub BeDescripcion_DefaultButtonClick(sender As Object, e As RoutedEventArgs) Handles beDescripcion.DefaultButtonClick

        Dim siniestro As siniestros = DataContext

        ' If idCulpa has no value, the code stays empty and is passed unchanged to the description
        ' dialog.
        Dim codigo_informe As String = ""
        If siniestro.idCulpa.HasValue Then
            ' First throws if no enumeration has this id, so idCulpa must point at an existing
            ' row.
            Dim Culpa As enumeraciones = bd.enumeraciones.First(Function(x) x.idEnumeracion = siniestro.idCulpa.Value)
            ' For example, a fault code of "CULPA.ASEGURADO" selects report "DESSINCA", and any
            ' code other than the two listed selects "DESSIN".
            Select Case Culpa.Codigo
                Case "CULPA.CONTRARIO"
                    codigo_informe = "DESSINCC"
                Case "CULPA.ASEGURADO"
                    codigo_informe = "DESSINCA"
                Case Else
                    ' Cuando no tenemos ninguna culpa establecida usamos un informe sin.
                    codigo_informe = "DESSIN"
            End Select
        End If
        Dim dxw As New dxwDescripcionesSiniestros(bd, codigo_informe)
        If dxw.ShowDialog Then siniestro.DescripcionSiniestro = dxw.Descripcion
    End Sub

    Private Sub BiBuscarTipoGestion_Click(sender As Object, e As RoutedEventArgs) Handles biBuscarTipoGestion.Click
        Dim siniestro As bdGestionSeltefen.siniestros = DataContext

        Dim Gestion As gestionessiniestros
        Dim fc_nueva As Boolean = False
        ' On the grid's new-item row, a row is added first so there is an object to receive
        ' idTipo. Otherwise, pending edits are committed so the focused row is current.
        If gcGestiones.View.FocusedRowHandle = GridControl.NewItemRowHandle Then
            fc_nueva = True
            tvGestiones.AddNewRow()
            Gestion = gcGestiones.GetRow(GridControl.NewItemRowHandle)
        Else
            gcGestiones.View.CommitEditing(True)
            Gestion = gcGestiones.GetFocusedRow()
        End If
        Dim Dxw As New dxwTiposGestionesSiniestros(bd)
        If Dxw.ShowDialog Then
            Gestion.idTipo = Dxw.idTipoGestion
            ' Only for a newly added row does focus move on to the next cell after the type is
            ' set.
            If fc_nueva Then
                tvGestiones.MoveNextCell()
            End If
        End If

    End Sub
    Private Sub BeCIAContrario_DefaultButtonClick(sender As Object, e As RoutedEventArgs) Handles beCIAContrario.DefaultButtonClick

        Dim siniestro As siniestros = DataContext

        ' The chosen insurer is assigned only on confirmation; cancelling leaves CiaContrario
        ' untouched.
        Dim SelCompanias As New dxwCompanias(bd)
        If SelCompanias.ShowDialog Then
            siniestro.CiaContrario = SelCompanias.Cia
        End If
    End Sub

    ''' <summary>
    ''' The text block is stored only the first time, so later Loaded events neither replace it nor
    ''' re-run the alert.
    ''' </summary>
    Private Sub TbAlerta_Loaded(sender As Object, e As RoutedEventArgs)
        Try
            If tbAlerta Is Nothing Then
                tbAlerta = sender
                EstableceAlerta()
            End If
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    ''' <summary>
    ''' Does nothing until TbAlerta_Loaded has stored the text block. A missing policy or empty
    ''' AvisosEntidades hides it with Hidden, which keeps its layout space.
    ''' </summary>
    Private Sub EstableceAlerta()
        Try
            If tbAlerta IsNot Nothing Then
                Dim siniestro As siniestros = DataContext
                If siniestro.polizassg IsNot Nothing AndAlso siniestro.polizassg.AvisosEntidades <> "" Then
                    tbAlerta.Visibility = Visibility.Visible
                    Dim aviso = siniestro.polizassg.AvisosEntidades
                    tbAlerta.Text = "Atención: " & siniestro.polizassg.AvisosEntidades
                    ' The sbBlink storyboard is retargeted at tbAlerta before starting; if the
                    ' resource is missing, FindResource throws into the Catch below.
                    Dim sbParpadeo As Storyboard = CType(FindResource("sbBlink"), Storyboard)
                    Storyboard.SetTarget(sbParpadeo, tbAlerta)
                    BeginStoryboard(sbParpadeo)
                Else
                    tbAlerta.Visibility = Visibility.Hidden
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and shown in a message box instead of propagating to the caller.
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

End Class
