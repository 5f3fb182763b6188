' Fills a chosen .xlsx workbook with the agent and subagent of each policy listed in it, and saves
' the result as a copy. EstableceDCPrincipal offers a single "GENERAR EXCEL" action, and ObtieneBD
' creates the context that ObtienePermisos reads permissions from. The EjecutarAccion handler asks
' for a file and passes it to RellenaExcelConAgenteBD, along with the column letters, character
' count and sheet index typed by the user. That method walks the policy column from row 2 down,
' looks each number up in its own database context, writes the results into the agent columns,
' then saves and opens the copy.
Imports System.Windows
Imports tsWPF
Imports bdGestionSeltefen

Partial Public Class ucExcelConAgente
    Inherits tsUserControl
    ''' <summary>
    ''' Set by ObtieneBD and read by ObtienePermisos, so it holds Nothing until ObtieneBD has run.
    ''' </summary>
    Private bd As gestionseltefenEntities

    Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "ExcelConAgente"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Excel Con Agente"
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
        docpanel.Caption = "Rellenar Excel con Agente"
    End Sub

    Public Overrides Sub Cargado()

    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion

        Dim lAcciones As New List(Of Accion)
        lAcciones.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR EXCEL"})

        ContenedorAplicacion.cbAcciones.ItemsSource = lAcciones
        ' Preselects the only action that EjecutarAccion handles.
        ContenedorAplicacion.beAcciones.EditValue = lAcciones.First.idAccion

        Return Comun.EstadosAplicacion.Nuevo
    End Function

    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim pp As tsWPF.Permisos
        pp = Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", Utilidades.dsc.idUsuario)
        ' Permissions come from the AP.SEG-GENERALES entry for the current user, but deleting and
        ' creating are turned off whatever that entry grants.
        pp.Eliminar = False
        pp.Nuevos = False

        Return pp
    End Function

    Private Sub ucExcelConAgente_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Select Case idAccion
            Case 1
                Try
                    Dim OpenFileDialog As New Microsoft.Win32.OpenFileDialog()
                    OpenFileDialog.CheckPathExists = True
                    OpenFileDialog.Filter = "Documento .xlsx|*.xlsx"
                    ' GetValueOrDefault turns a cancelled dialog (False or Nothing) into False, so
                    ' no file is processed and only the splash cleanup below runs.
                    If OpenFileDialog.ShowDialog().GetValueOrDefault Then
                        If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                            DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                        End If
                        DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando Informe ...")

                        ' The number boxes are converted to Integer when passed. The called method
                        ' catches its own errors, so this Catch mainly covers the dialog and the
                        ' splash.
                        RellenaExcelConAgenteBD(OpenFileDialog.FileName, teColAgente.Text, teColSubAgente.Text, teColPoliza.Text, teNumCaracteres.Text, teNumHoja.Text)

                    End If

                    If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                        DevExpress.Xpf.Core.DXSplashScreen.Close()
                    End If
                Catch ex As Exception
                    If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                        DevExpress.Xpf.Core.DXSplashScreen.Close()
                    End If

                    DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
                End Try
        End Select
    End Sub


    Private Sub RellenaExcelConAgenteBD(ruta As String, columnaAgente As String, columnaSubagente As String, columnaPoliza As String, numeroCaracteres As Integer, numeroHoja As Integer)
        Try


            Using bdCN = gestionseltefenEntities.NuevoContextoCN

            Using workbook As New DevExpress.Spreadsheet.Workbook

            workbook.LoadDocument(ruta, DevExpress.Spreadsheet.DocumentFormat.Xlsx)

            ' Row 1 is the header row, which receives the AGENTE and SUBAGENTE titles, so data
            ' starts at row 2.
            Dim LineaTratada As Integer = 2
            Dim numerrores As Integer

            workbook.Worksheets(numeroHoja).Cells(columnaAgente & "1").Value = "AGENTE"
            workbook.Worksheets(numeroHoja).Cells(columnaSubagente & "1").Value = "SUBAGENTE"

            Dim linea = 0
            ' Do...Loop While runs the body for row 2 even if that row is empty, then stops at the
            ' first row whose policy cell is empty.
            Do

                Dim numeroPoliza As String = workbook.Worksheets(numeroHoja).Cells(columnaPoliza & CStr(LineaTratada)).Value.ToString
                ' Normalises the number to exactly numeroCaracteres characters. With 8,
                ' "123456789012" keeps its last 8 as "56789012", and "12345" is padded to
                ' "00012345".
                If numeroPoliza.Count > numeroCaracteres Then numeroPoliza = numeroPoliza.Substring(numeroPoliza.Count - numeroCaracteres)
                If numeroPoliza.Count < numeroCaracteres Then numeroPoliza = numeroPoliza.PadLeft(numeroCaracteres, "0")


                Try


                    DevExpress.Xpf.Core.DXSplashScreen.SetState("Procesando linea " & (LineaTratada).ToString)

                    ' Among matching rows, the one with the lowest NumeroSuplemento is taken. If
                    ' none matches, the row's cells are left untouched and the row is not counted
                    ' as an error.
                    Dim poliza = bdCN.polizassg.Where(Function(x) x.NumeroPoliza = numeroPoliza).OrderBy(Function(x) x.NumeroSuplemento).FirstOrDefault

                    If poliza IsNot Nothing Then
                        Dim agente As String = poliza.agentes.Codigo & " (" & poliza.agentes.Nombre & ")"
                        ' Both cells read "Codigo (Nombre)". A policy without a subagent gets an
                        ' empty subagent cell.
                        Dim subagente As String = If(poliza.subagentes IsNot Nothing, poliza.subagentes.Codigo & " (" & poliza.subagentes.Nombre & ")", "")

                        workbook.Worksheets(numeroHoja).Cells(columnaAgente & CStr(LineaTratada)).Value = agente
                        workbook.Worksheets(numeroHoja).Cells(columnaSubagente & CStr(LineaTratada)).Value = subagente

                    End If
                Catch
                    ' Any failure on one row blanks both cells and is counted, and the loop
                    ' carries on with the next row.
                    workbook.Worksheets(numeroHoja).Cells(columnaAgente & CStr(LineaTratada)).Value = ""
                    workbook.Worksheets(numeroHoja).Cells(columnaSubagente & CStr(LineaTratada)).Value = ""
                    numerrores = numerrores + 1
                End Try

                LineaTratada += 1

            Loop While workbook.Worksheets(numeroHoja).Cells(columnaPoliza & CStr(LineaTratada)).Value.ToString <> ""


            Dim ColumnaRangoAgente = workbook.Worksheets.Item(numeroHoja).Columns.Item(columnaAgente)
            ColumnaRangoAgente.AutoFitColumns()

            Dim ColumnaRangoSubAgente = workbook.Worksheets.Item(numeroHoja).Columns.Item(columnaSubagente)
            ColumnaRangoSubAgente.AutoFitColumns()


            Dim Pos = ruta.LastIndexOf(".")
            ' Inserts _Relleno before the last dot, so lista.xlsx becomes lista_Relleno.xlsx and
            ' the loaded file is not overwritten.
            Dim rutaRelleno As String = ruta.Substring(0, Pos) & "_Relleno" + ruta.Substring(Pos)


            IO.File.WriteAllBytes(rutaRelleno, workbook.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xlsx))
            ' Opens the saved copy with the program associated with .xlsx.
            System.Diagnostics.Process.Start(rutaRelleno)

            If numerrores > 0 Then
                ' The splash is closed before the warning appears, so the caller's later IsActive
                ' check finds it already closed.
                If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                    DevExpress.Xpf.Core.DXSplashScreen.Close()
                End If
                DevExpress.Xpf.Core.DXMessageBox.Show("No se pudo obtener el agente de " & numerrores.ToString & " líneas, que se han dejado en blanco.", "Atención")
            End If
            End Using
            End Using

        Catch ex As Exception
            ' Load, sheet and save errors end the whole run here and are shown here, so the caller
            ' never receives them.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If

            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

End Class
