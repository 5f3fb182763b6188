' Reads client contact data from Excel workbooks chosen by the user and copies valid values onto
' matching client records and their policies. The load action reads a CIF, two phones and an email
' from each row of a chosen sheet, looks the client up in an Entity Framework context and builds a
' result list shown in grid gc. Changes stay pending in the context assigned to Contexto, for the
' save flow made visible in Cargado. That flow's AntesGuardar and DespuesGuardar hooks open and
' close a splash screen and clear the grid. ObtieneBD creates the first context, which
' ObtienePermisos reads; each load then replaces it.
Imports System.Data.Entity.Infrastructure
Imports System.Data.Objects.SqlClient
Imports System.Windows
Imports bdGestionSeltefen
Imports DevExpress.Data
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Printing
Imports tsl5
Imports tsl5.Extensiones
Imports tsWPF

Public Class ucActAseguradosDesdeExcel
    Inherits tsUserControl


    ''' <summary>
    ''' Context shared by ObtieneBD, ObtienePermisos and the load action. Each load assigns a new
    ''' instance, so entities changed by an earlier unsaved load are tracked by the previous
    ''' context, not this one.
    ''' </summary>
    Private bd As gestionseltefenEntities

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "ucActAseguradosDesdeExcel"
        End Get
    End Property


    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Asegurados"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub
    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Actualiza Asegurado desde Excel"
    End Sub

    Public Overrides Sub Cargado()
        ContenedorAplicacion.btGuardar.IsVisible = True
    End Sub

    ''' <summary>
    ''' Offers one action, id 1, which is the only case EjecutarAccion handles, and preselects it so
    ''' the user can run it at once.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion

        Dim lista As New List(Of Accion)
        lista.Add(New Accion With {
                  .idAccion = 1,
                  .Descripcion = "CARGA EXCEL DE ASEGURADOS"
                  })

        ContenedorAplicacion.cbAcciones.ItemsSource = lista
        ContenedorAplicacion.beAcciones.EditValue = lista.First.idAccion

        Return Comun.EstadosAplicacion.Terminado

    End Function

    Public Overrides Function ObtieneBD() As Object

        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)

        Return bd

    End Function
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos

        ' Reads permissions through bd, so ObtieneBD must have run first. Delete and create are
        ' switched off because this screen only updates existing clients.
        Dim Permisos As tsWPF.Permisos = Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", Utilidades.dsc.idUsuario)
        Permisos.Eliminar = False
        Permisos.Nuevos = False

        Return Permisos

    End Function


    Private Sub ucActAseguradosDesdeExcel_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion

        Try

            Select Case idAccion
                Case 1

                    Dim ofd As New Microsoft.Win32.OpenFileDialog
                    ofd.CheckPathExists = True
                    ofd.Filter = "Documentos Excel|*.xlsx;*.xls"
                    ' Every chosen file is read in turn into the same list, so duplicate detection
                    ' covers all files, not just one.
                    ofd.Multiselect = True

                    Dim hay As Boolean = False

                    Dim res As Boolean? = ofd.ShowDialog

                    ' ShowDialog returns a nullable Boolean. Both Nothing and False skip the load,
                    ' so a cancelled dialog does nothing.
                    If res Then

                        Dim MUltiArchivo As String() = ofd.FileNames

                        DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                        DXSplashScreen.SetState("Leyendo Ficheros excel ...")


                        Dim lista As New List(Of EntidadAActualizar)

                        ' The editors hold a sheet index and column letters. The index goes to the
                        ' Worksheets indexer, and each letter is joined with a row number to form
                        ' a cell address, e.g. column "B" and row 2 give "B2".
                        Dim numHoja As Integer = teNumHoja.EditValue.ToString
                        Dim CIF = teColCIF.EditValue.ToString
                        Dim Tlf1 = teColTlf1.EditValue.ToString
                        Dim Tlf2 = teColTlf2.EditValue.ToString
                        Dim Email = teColEmail.EditValue.ToString

                        ' A fresh context is built for each load and handed to Contexto, so the
                        ' changes made below are the ones the save flow sees.
                        bd = gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)
                        Contexto = bd

                        Dim AhoraExacto = bbdd.AhoraMysql(bd)


                        For Each Archivo In MUltiArchivo

                            Using wk As New Workbook()
                            wk.LoadDocument(Archivo)

                            ' Row 1 is treated as a header. Because the loop tests at its end, row
                            ' 2 is always processed, and reading stops at the first row whose CIF
                            ' cell is empty.
                            Dim fila As Integer = 2

                            Do

                                ' The CIF is upper-cased before the lookup and stored that way in
                                ' the result row, so duplicate checks across rows compare the same
                                ' form.
                                Dim CifExcel As String = wk.Worksheets(numHoja).Cells(CIF & fila.ToString).Value.ToString.ToUpper

                                ' One database query per Excel row, against the client table of
                                ' the current context.
                                Dim entidadEncontrada As entidades = bd.entidades.FirstOrDefault(Function(x) x.CIF = CifExcel)

                                Dim NvoEntidad As New EntidadAActualizar
                                NvoEntidad.Telefono1 = wk.Worksheets(numHoja).Cells(Tlf1 & fila.ToString).Value.ToString
                                NvoEntidad.Telefono2 = wk.Worksheets(numHoja).Cells(Tlf2 & fila.ToString).Value.ToString
                                NvoEntidad.Email = wk.Worksheets(numHoja).Cells(Email & fila.ToString).Value.ToString.ToLower
                                NvoEntidad.CIF = CifExcel

                                If entidadEncontrada IsNot Nothing Then
                                    ' The first row for a CIF updates the client. Later rows with
                                    ' the same CIF, from this file or another, are listed with a
                                    ' message and change nothing.
                                    If lista.Any(Function(X) X.CIF = CifExcel) = False Then
                                        lista.Add(NvoEntidad)
                                        NvoEntidad.RazonSocial = entidadEncontrada.RazonSocial
                                        ' Later checks overwrite this message, so only the last
                                        ' failure shows. For example, a bad phone 1 and a bad
                                        ' email leave "EMAIL INVÁLIDO".
                                        NvoEntidad.MensajeError = ""

                                        ' An empty cell leaves the stored value as it is, and an
                                        ' invalid value is reported but never written.
                                        If NvoEntidad.Telefono1 <> "" Then
                                            If NvoEntidad.Telefono1.EsNumeroTelefonoEspañolValido Then
                                                entidadEncontrada.Telefono1 = NvoEntidad.Telefono1
                                            Else
                                                NvoEntidad.MensajeError = "TELEFONO 1 INVÁLIDO"
                                            End If
                                        End If

                                        If NvoEntidad.Telefono2 <> "" Then
                                            If NvoEntidad.Telefono2.EsNumeroTelefonoEspañolValido Then
                                                entidadEncontrada.Telefono2 = NvoEntidad.Telefono2
                                            Else
                                                NvoEntidad.MensajeError = "TELEFONO 2 INVÁLIDO"
                                            End If
                                        End If

                                        ' Drops a second phone that repeats the first. For
                                        ' example, if the sheet's phone 2 equals the client's
                                        ' existing phone 1, Telefono2 becomes empty.
                                        If entidadEncontrada.Telefono1 = entidadEncontrada.Telefono2 Then entidadEncontrada.Telefono2 = ""

                                        If NvoEntidad.Email <> "" Then
                                            If NvoEntidad.Email.EsEmailValido Then
                                                entidadEncontrada.Email = NvoEntidad.Email
                                            Else
                                                NvoEntidad.MensajeError = "EMAIL INVÁLIDO"
                                            End If
                                        End If

                                        ' Copies the same values onto every policy of the client.
                                        ' Invalid values are skipped here without a further
                                        ' message, because the client-level checks above already
                                        ' set one.
                                        For Each poliz As entidadespolizas In entidadEncontrada.entidadespolizas
                                            If NvoEntidad.Telefono1 <> "" Then
                                                If NvoEntidad.Telefono1.EsNumeroTelefonoEspañolValido Then
                                                    poliz.Telefono1 = NvoEntidad.Telefono1
                                                End If
                                            End If

                                            If NvoEntidad.Telefono2 <> "" Then
                                                If NvoEntidad.Telefono2.EsNumeroTelefonoEspañolValido Then
                                                    poliz.Telefono2 = NvoEntidad.Telefono2
                                                End If
                                            End If

                                            ' Applies the same rule per policy, so no policy keeps
                                            ' a second phone equal to its first.
                                            If poliz.Telefono1 = poliz.Telefono2 Then poliz.Telefono2 = ""

                                            If NvoEntidad.Email <> "" Then
                                                If NvoEntidad.Email.EsEmailValido Then
                                                    poliz.Email = NvoEntidad.Email
                                                End If
                                            End If
                                        Next

                                    Else
                                        NvoEntidad.MensajeError = "ASEGURADO YA INCLUIDO EN LISTADO"
                                        lista.Add(NvoEntidad)
                                    End If
                                Else
                                    ' Unknown CIFs are still listed, with no company name, so the
                                    ' user can see which rows were ignored.
                                    NvoEntidad.RazonSocial = ""
                                    NvoEntidad.MensajeError = "ASEGURADO NO ENCONTRADO"
                                    lista.Add(NvoEntidad)
                                End If

                                fila += 1

                            Loop While wk.Worksheets(numHoja).Cells(CIF & fila.ToString).Value.ToString <> ""
                            End Using

                        Next

                        ' The grid shows every row read; a row that changed no client carries
                        ' the reason in its message.
                        gc.ItemsSource = lista

                        ' Closed here only on success. The Catch block closes it when any step
                        ' fails.
                        DXSplashScreen.Close()

                    End If

            End Select

        Catch ex As Exception
            ' Any exception ends the whole load. The grid is not refreshed, but entities changed
            ' before the failure remain modified in the context.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Error")

        End Try

    End Sub

    ''' <summary>
    ''' Only shows progress. The splash is closed in DespuesGuardar.
    ''' </summary>
    Private Sub ucActAseguradosDesdeExcel_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar

        DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
        DXSplashScreen.SetState("Guardando Cambios ...")

    End Sub

    Private Sub ucActAseguradosDesdeExcel_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        ' Clears the grid after saving, so its messages are not shown again for a batch that is
        ' already saved.
        gc.ItemsSource = Nothing
        If DXSplashScreen.IsActive Then
            DXSplashScreen.Close()
        End If


    End Sub


    ''' <summary>
    ''' One instance per Excel row read, used only for display in the grid. RazonSocial comes from
    ''' the database and is empty when the CIF is not found, and MensajeError is empty when every
    ''' value was applied.
    ''' </summary>
    Friend Class EntidadAActualizar


        Public Property RazonSocial As String
        Public Property CIF As String
        Public Property Telefono1 As String
        Public Property Telefono2 As String
        Public Property Email As String
        Public Property MensajeError As String

    End Class

End Class
