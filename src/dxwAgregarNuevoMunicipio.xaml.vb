' A dialog that takes a five-digit postal code and a municipality name, checks the code's first
' two digits against the provinces table, and gets a municipality code from the data context. The
' constructor opens a context that lives as long as the window and is disposed on Closed. Both the
' postal-code change handler and the accept handler query that context. On acceptance, the trimmed
' postal code and the resolved municipality code are left in the Friend fields, and DialogResult
' is set to True.
Imports System.Data.Entity
Imports System.Linq
Imports System.Windows
Imports PKICOAS
Imports tsl5.Extensiones

Public Class dxwAgregarNuevoMunicipio

    ''' <summary>
    ''' Holds the constructor argument until acceptance overwrites it with the trimmed text from the
    ''' editor.
    ''' </summary>
    Friend _CodigoPostal As String
    ''' <summary>
    ''' Set only on successful acceptance, so it stays Nothing after a cancel or a failed
    ''' validation.
    ''' </summary>
    Friend _CodigoMunicipio As String
    Private bd As bdGestionSeltefen.gestionseltefenEntities

    Private Sub dxwAgregarNuevoMunicipio_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        teCodigoPostal.Focus()
    End Sub

    Public Sub New(Optional CodigoPostal As String = "")

        ' Llamada necesaria al diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        _CodigoPostal = CodigoPostal
        teCodigoPostal.EditValue = CodigoPostal
    End Sub

    Private Sub dxwAgregarNuevoMunicipio_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        bd.Dispose()
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        Try
            If teMunicipio.EditValue IsNot Nothing AndAlso teCodigoPostal.EditValue IsNot Nothing Then
                _CodigoPostal = teCodigoPostal.EditValue.ToString.Trim
                ' The length is checked after trimming, so " 28001 " passes as "28001" while
                ' "2800" raises a TSException that the first Catch shows as a plain message.
                If _CodigoPostal.Length <> 5 Then Throw New PKICOAS.TSException("El código postal es erróneo", "ERROR_COMUN.CODIGO_ERRONEO", Nothing)
                ' For example, "28001" gives the province code "28", which must match a
                ' provincias.CodigoProvincia row or the next line throws.
                Dim codigoProvincia As String = _CodigoPostal.Substring(0, 2)
                Dim prov As bdGestionSeltefen.provincias = bd.provincias.FirstOrDefault(Function(x) x.CodigoProvincia = codigoProvincia)
                If prov Is Nothing Then Throw New PKICOAS.TSException("El código postal no pertenece a ninguna provincia", "ERROR_COMUN.PROVINCIA_ERRONEA", Nothing)
                Dim mun As String = teMunicipio.EditValue
                ' A blank name raises a general Exception, so it goes to the second Catch and is
                ' logged as well as shown.
                If mun.NothingAVacio = "" Then Throw New Exception("El municipio es obligatorio")
                ' Both fields are filled before DialogResult is set, so they hold their final
                ' values once the dialog closes.
                _CodigoMunicipio = bd.ObtieneCodigoMunicipioMasCoincidente(_CodigoPostal, mun, False)
                DialogResult = True
                Close()
            Else
                DevExpress.Xpf.Core.DXMessageBox.Show("El codigo postal y el municipio son obligatorios", "Atención")
            End If
        Catch ex As PKICOAS.TSException
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp("dxwagregarnuevomunicipio_aceptar_click", ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the accept check, this does not trim: only a value of exactly five characters looks
    ''' up the province, and anything else clears the province box.
    ''' </summary>
    Private Sub teCodigoPostal_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teCodigoPostal.EditValueChanged
        Dim v As String = teCodigoPostal.EditValue
        If v IsNot Nothing AndAlso v.Length = 5 Then
            Dim codigoProvincia As String = v.Substring(0, 2)
            Dim prov As bdGestionSeltefen.provincias = bd.provincias.FirstOrDefault(Function(x) x.CodigoProvincia = codigoProvincia)
            If prov IsNot Nothing Then
                cbProvincia.EditValue = prov.Nombre
            Else
                cbProvincia.EditValue = ""
            End If
        Else
            cbProvincia.EditValue = ""
        End If
    End Sub

End Class
