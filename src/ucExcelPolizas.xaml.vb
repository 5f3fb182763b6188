' Fills an existing spreadsheet with policy data from the extended policy view, row by row,
' matching each row by the policy number read from one column. EstableceDCPrincipal builds
' ListaCampos from the view's property names and binds it to the grid, where the user types a
' target column letter for each field. It also registers the single "GENERAR EXCEL" action. The
' action handler calls RellenaExcel, which reads the sheet settings from the editors, asks for the
' input and output files, looks each row's policy up in memory and writes the mapped fields.
' ListaCampos is the state shared between the grid and the filling routine.
Imports bdGestionSeltefen
Imports tsl5.Extensiones
Imports DevExpress.Spreadsheet
Imports System.Linq.Expressions
Imports DevExpress.Xpf.Core
Imports System.Linq.Dynamic
Imports tsl5

Public Class ucExcelPolizas
    Inherits tsWPF.tsUserControl
    Dim bd As gestionseltefenEntities
    ''' <summary>
    ''' One grid row of the mapping: NombreCampo is a property name of vf_polizasextendidas and
    ''' Columna is the spreadsheet column letter the user enters for it.
    ''' </summary>
    Private Class CampoPoliza
        Public Property NombreCampo As String
        Public Property Columna As String
        Public Sub New()
            ' Columna starts empty, so a field stays unmapped and is left out of DefinidosCampos
            ' until the user types a column.
            Me.Columna = ""
        End Sub
    End Class

    ''' <summary>
    ''' Appended to by every call of EstableceDCPrincipal and never cleared here.
    ''' </summary>
    Dim ListaCampos As New List(Of CampoPoliza)
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "ExcelPolizas"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Excel Con Datos de Póliza"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional ByVal Background As Boolean = False)
    End Sub
    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Rellenar Excel con Datos de la Póliza"
    End Sub

    Public Overrides Sub Cargado()

    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional ByVal Background As Boolean = False, Optional ByVal FuerzaNuevo As Boolean = False, Optional ByVal Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion
        Dim campos = tsWPF.modExtensiones.ObtieneCampos(GetType(vf_polizasextendidas))
        ' Names containing "tmp" in any letter case are skipped, and the rest are sorted
        ' alphabetically.
        For Each s In (From x In campos Where Not x.ToLower.Contains("tmp") Order By x)
            Dim cp As New CampoPoliza
            With cp
                .NombreCampo = s
            End With
            Me.ListaCampos.Add(cp)
        Next
        Me.gc.ItemsSource = ListaCampos

        Dim la As New List(Of tsWPF.Accion)
        la.Add(New tsWPF.Accion With {
               .idAccion = 1,
               .Descripcion = "GENERAR EXCEL"
           })


        Me.ContenedorAplicacion.cbAcciones.ItemsSource = la
        ' Preselects idAccion 1, the only value handled by ucExcelPolizas_EjecutarAccion.
        Me.ContenedorAplicacion.beAcciones.EditValue = la.First.idAccion

        Return tsWPF.Comun.EstadosAplicacion.Consulta
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Uses the context set by ObtieneBD and the current user's rights on "AP.SEG-GENERALES",
        ' then turns off delete and new.
        Dim p = Utilidades.ObtienePermisos(Me.bd, "AP.SEG-GENERALES", Utilidades.dsc.idUsuario)
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function


    Private Sub ucExcelPolizas_EjecutarAccion(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByVal idAccion As Integer) Handles Me.EjecutarAccion
        Select Case idAccion
            Case 1
                ' The splash screen is closed on both the success path and the error path.
                Try
                    RellenaExcel()
                    If DXSplashScreen.IsActive Then
                        DXSplashScreen.Close()
                    End If
                Catch ex As Exception
                    If DXSplashScreen.IsActive Then
                        DXSplashScreen.Close()
                    End If
                    DXMessageBox.Show(ex.Message, "Atención")
                End Try
        End Select
    End Sub

    Private Sub RellenaExcel()
        Try
            ' nHoja indexes Worksheets by position, while filaRotulos and fila are row numbers
            ' joined to column letters to build references such as "C5".
            Dim nHoja As Integer = Me.teNumeroHoja.EditValue
            Dim filaRotulos As Integer = Me.teFilaRotulos.EditValue

            Dim tamaño As Integer = Me.teNumCaracteres.EditValue
            Dim fila As Integer = Me.tePrimeraFila.EditValue

            Dim errores = 0
            Dim DefinidosCampos = From x In Me.ListaCampos Where x.Columna.NothingAVacio <> ""
            ' Both checks run before any dialog opens, so a missing mapping or policy column stops
            ' the routine with a message and no file is touched.
            If DefinidosCampos.Count = 0 Then Throw New Exception("Es necesario marcar alguna columna de algún campo")

            If Me.teColumnaPoliza.EditValue Is Nothing OrElse Me.teColumnaPoliza.EditValue = "" Then Throw New Exception("La columna del nº de póliza es obligatoria")

            Dim letraColumnaPoliza As String = Me.teColumnaPoliza.EditValue
            Dim ofd = New Microsoft.Win32.OpenFileDialog()
            ofd.CheckPathExists = True
            ofd.Filter = "Documento Excel|*.xlsx;*.xls;*.csv"
            ofd.Title = "Seleccione el Documento a rellenar"
            If ofd.ShowDialog Then
                Dim sdialog As New Microsoft.Win32.SaveFileDialog
                sdialog.Filter = "Fichero Excel (*.xlsx)|*.xlsx"
                sdialog.DefaultExt = ".xml"
                sdialog.FileName = "Relleno.xlsx"
                sdialog.Title = "Seleccione el la ruta para el fichero relleno"
                If sdialog.ShowDialog Then

                    If Not DXSplashScreen.IsActive Then
                        DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(System.Windows.WindowStartupLocation.CenterScreen)
                    End If
                    DXSplashScreen.SetState("Generando Fichero Excel ...")

                    ' Replaces the context from ObtieneBD with a new one used only for the lookups
                    ' below.
                    bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True)

                    Using workbook As New DevExpress.Spreadsheet.Workbook()
                    workbook.LoadDocument(ofd.FileName)

                    ' A header is written only when filaRotulos is above zero. For example,
                    ' Columna "C" with filaRotulos 1 puts the field name in C1.
                    If filaRotulos > 0 Then
                        For Each c In DefinidosCampos
                            workbook.Worksheets(nHoja).Cells(c.Columna & filaRotulos.ToString).Value = c.NombreCampo
                        Next
                    End If

                    ' The whole view is loaded once, so each row's lookup below is an in-memory
                    ' query, not a database round trip.
                    Dim vpol = bd.vf_polizasextendidas.ToList

                    Dim NoEncontrados As Boolean = False

                    ' Do…Loop Until processes the starting row before any test. The loop then
                    ' stops at the first row whose policy cell reads as an empty string.
                    Do

                        DXSplashScreen.SetState("Rellenando Fila " & fila.ToString & "...")
                        Try
                            Dim numeroPoliza As String = workbook.Worksheets(nHoja).Cells(letraColumnaPoliza & fila.ToString).Value.ToString
                            Dim numeroPoliza2 = numeroPoliza
                            ' Normalises the number to tamaño characters when tamaño is above
                            ' zero. With tamaño 6, "12345678" keeps its last six characters,
                            ' "345678", and "123" becomes "000123". With tamaño 0 the number is
                            ' used as read.
                            If tamaño > 0 Then
                                If numeroPoliza.Length > tamaño Then
                                    numeroPoliza2 = numeroPoliza.Substring(numeroPoliza.Count - tamaño)
                                End If
                                If numeroPoliza.Length < tamaño Then
                                    numeroPoliza2 = numeroPoliza.PadLeft(tamaño, "0")
                                End If
                            End If

                            ' Two candidates: the highest supplement with no FechaBaja, and the
                            ' highest supplement that has a FechaBaja.
                            Dim polizanosuplementosao = (From x In vpol Where x.NumeroPoliza = numeroPoliza2 And x.FechaBaja Is Nothing Order By x.NumeroSuplemento Descending).FirstOrDefault
                            Dim polizaosuplementosnoao = (From x In vpol Where x.NumeroPoliza = numeroPoliza2 And x.FechaBaja IsNot Nothing Order By x.NumeroSuplemento Descending).FirstOrDefault
                            Dim poliza As bdGestionSeltefen.vf_polizasextendidas = Nothing
                            ' If both exist, the one with the later FechaEfecto wins, and a tie
                            ' goes to the one without FechaBaja. If only one exists it is used; if
                            ' neither exists, poliza stays Nothing.
                            If polizanosuplementosao IsNot Nothing Then
                                If polizaosuplementosnoao IsNot Nothing Then
                                    If polizaosuplementosnoao.FechaEfecto > polizanosuplementosao.FechaEfecto Then
                                        poliza = polizaosuplementosnoao
                                    Else
                                        poliza = polizanosuplementosao
                                    End If
                                Else
                                    poliza = polizanosuplementosao
                                End If
                            Else
                                poliza = polizaosuplementosnoao
                            End If


                            If poliza IsNot Nothing Then
                                For Each c As CampoPoliza In DefinidosCampos
                                    ' Each value is read by reflection using NombreCampo as the
                                    ' property name. An exception here ends the row, so that row's
                                    ' remaining fields stay unwritten.
                                    workbook.Worksheets(nHoja).Cells(c.Columna & fila.ToString).SetValue(poliza.GetType().GetProperty(c.NombreCampo).GetValue(poliza))
                                Next
                            Else
                                NoEncontrados = True
                                ' Unmatched rows get their whole row font turned red, and a flag
                                ' is set for the warning at the end.
                                workbook.Worksheets(nHoja).Rows(fila.ToString).Font.Color = System.Drawing.Color.Red
                            End If
                        Catch ex As Exception
                            ' Only counted, so the warning after saving cannot say which rows or
                            ' fields failed.
                            errores = errores + 1
                        End Try
                        ' A row that fails is counted and passed over like the others.
                        fila = fila + 1

                    Loop Until workbook.Worksheets(nHoja).Cells(letraColumnaPoliza & fila.ToString).Value.ToString = ""

                    ' Only the mapped columns are auto-fitted; the policy column and other columns
                    ' keep their widths.
                    For Each c As CampoPoliza In DefinidosCampos
                        Dim rango = workbook.Worksheets(nHoja).Columns(c.Columna)
                        rango.AutoFitColumns()
                    Next

                    DXSplashScreen.SetState("Guardando Fichero ...")
                    ' The output is always saved in xlsx format, whatever format the input file
                    ' had.
                    System.IO.File.WriteAllBytes(sdialog.FileName, workbook.SaveDocument(DocumentFormat.Xlsx))

                    If DXSplashScreen.IsActive Then
                        DXSplashScreen.Close()
                    End If


                    ' The two warnings are shown after the file is saved and the splash is closed.
                    ' Each appears only if its condition arose in at least one row.
                    If errores > 0 Then DXMessageBox.Show("Atención puede que haya campos que no hayan podido ser rellenados", "Atención")
                    If NoEncontrados Then DXMessageBox.Show("Atención, las filas con pólizas no encontrados en la bd se han resaltado en rojo", "Atención")
                    ' Opens the saved file with the program the shell associates with it.
                    Process.Start(sdialog.FileName)
                    End Using

                End If


            End If


        Catch ex As Exception
            ' Catches the validation exceptions thrown above, as well as failures in loading,
            ' querying or saving, and shows their message after the splash is closed.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

End Class
