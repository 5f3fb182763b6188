' Lists the agents in the grid gc and, on action 1, writes an Excel report of agrarian policies
' for the agents selected there and for the plan chosen in tePlan. ObtieneBD creates the entity
' context kept in bd. Every query here reads that context, so ObtieneBD has to run before
' EstableceDCPrincipal, ObtienePermisos or the report. EstableceDCPrincipal sets the plan to the
' current year, starts the agent load through ObtieneAgentesAsync and registers the single report
' action with the container. The report fills a template workbook row by row, groups each agent's
' policies by plan line and closes every group with sum formulas.
Imports DevExpress.Data.Filtering
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid
Imports System.Data.Objects
Imports System.Data.Objects.SqlClient
Imports System.Drawing
Imports System.IO
Imports System.Linq.Dynamic
Imports System.Windows.Controls.Primitives
Imports bdGestionSeltefen
Imports tsWPF
Imports System.Windows

Public Class ucListadoPolAgrAgePlan

    ''' <summary>
    ''' Entity context shared by all queries in this control. It is assigned only in ObtieneBD and
    ''' stays Nothing until then.
    ''' </summary>
    Dim bd As gestionseltefenEntities
    ''' <summary>
    ''' Identifier and description strings the host reads for this screen; both are fixed literals.
    ''' </summary>
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "Listado Pólizas Agrario Agentes Por PLAN"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Listado Pólizas Agrario Agentes PLAN"
        End Get
    End Property
    ''' <summary>
    ''' Returns an empty name, since the screen lists and exports without a base table of its own.
    ''' </summary>
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return ""
        End Get
    End Property
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub
    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Polizas Agrarios"
    End Sub
    ''' <summary>
    ''' Builds the grid columns from the properties of the agentes type and makes gc the grid whose
    ''' selected rows the report reads.
    ''' </summary>
    Public Overrides Sub Cargado()
        Dim tMaestra As Type = GetType(agentes)
        gc.AgregaTodosCampos(tMaestra, False, True)

        HabilitarRefresco = True

        GridSeleccion = gc
    End Sub
    ''' <summary>
    ''' Returns all agents ordered by name. The query runs against the field bd and loads the whole
    ''' table into a list.
    ''' </summary>
    Public Function ObtieneAgentes(ByRef DataContext As Object, BackGround As Boolean) As List(Of agentes)
        Dim lAgentes As List(Of agentes) = Nothing
        lAgentes = bd.agentes.OrderBy(Function(x) x.Nombre).ToList
        Return lAgentes
    End Function
    ''' <summary>
    ''' Loads the agents into gc and into the DataContext. The Background path runs the query off
    ''' the UI thread with the container disabled; the other path runs it on the UI thread behind a
    ''' splash screen. Because this is an Async Sub, callers cannot await it.
    ''' </summary>
    Public Async Sub ObtieneAgentesAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim lAgentes As New List(Of agentes)
            If Background Then
                ContenedorAplicacion.IsEnabled = False
                ' Only the query runs on the thread pool. The code after the Await resumes on the
                ' UI context it was started from, so setting gc.ItemsSource stays on the UI
                ' thread.
                Await Task.Run(Sub() lAgentes = ObtieneAgentes(bd, Background))
            Else
                ' Reuses a splash screen that is already open instead of showing a second one.
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Buscando agentes ...")
                lAgentes = ObtieneAgentes(bd, Background)
            End If
            ' The same list feeds both the grid rows and the control's DataContext.
            gc.ItemsSource = lAgentes
            Me.DataContext = lAgentes
        Catch ex As Exception
            FuncionesDinamicas.ErrorNoControladoAp(Me, ex)
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' The Finally block runs on success and on failure, so the container is enabled again
            ' even when the background query throws. On the foreground path it was never disabled,
            ' and setting it again changes nothing.
            ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        ' The plan defaults to the current four-digit year; the report later keeps only the last
        ' two digits.
        tePlan.EditValue = Date.Now.Year

        ' The call is not awaited, so the agent list fills in later while this method goes on to
        ' set up the actions and returns Inicial.
        ObtieneAgentesAsync(bd, Background)
        Dim lAcciones As New List(Of tsWPF.Accion)
        lAcciones.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "GENERAR Listado Pólizas Agrario Agentes PLAN"})
        ' The container's action combo gets exactly one entry, id 1, which EjecutarAccion handles,
        ' and that entry is preselected on the next line.
        CType(ContenedorAplicacion.cbAcciones, DevExpress.Xpf.Editors.Settings.LookUpEditSettingsBase).ItemsSource = lAcciones
        ContenedorAplicacion.beAcciones.EditValue = lAcciones.First.idAccion

        Return Comun.EstadosAplicacion.Inicial
    End Function
    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto()

        Return bd
    End Function
    ''' <summary>
    ''' Reads the current user's permissions under the key AP.SEG-AGRARIOS through bd, so ObtieneBD
    ''' must already have run.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim oPermiso As tsWPF.Permisos = Utilidades.ObtienePermisos(bd, "AP.SEG-AGRARIOS", Utilidades.dsc.idUsuario)
        ' Deleting and creating are switched off whatever the stored permissions say.
        oPermiso.Eliminar = False
        oPermiso.Nuevos = False

        Return oPermiso
    End Function
    ''' <summary>
    ''' Only action id 1 does anything. After the user picks a target file, it builds the workbook,
    ''' saves it and opens it. Any exception closes the splash and appears in a message box.
    ''' Cancelling the dialog skips everything.
    ''' </summary>
    Private Sub ucListadoPolAgrAgePlan_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Select Case idAccion
            Case 1  'Generar Listado Polizas Agrario Por PLAN
                Try
                    Dim archivo As New System.Windows.Forms.SaveFileDialog
                    archivo.Filter = "Fichero Xlsx (*.xlsx|*.xlsx"
                    archivo.DefaultExt = ".xlsx"
                    If archivo.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                        ' The plan number is the third and fourth characters of the plan text: for
                        ' 2024, Substring(2, 2) gives "24", so NumPlan is 24. A value shorter than
                        ' four characters makes Substring throw, and the Catch reports it.
                        Dim NumPlan As Integer = CInt(tePlan.EditValue.ToString.Substring(2, 2))
                        ' Only the rows selected in gc are reported. With none selected, the saved
                        ' file holds just the template and the title in C2.
                        Dim LAgentes As IEnumerable(Of agentes) = gc.ElementosSeleccionados.Cast(Of agentes)()

                        Dim LAgentesIDs As New List(Of Integer)
                        For Each ag As agentes In LAgentes
                            LAgentesIDs.Add(ag.idAgente)
                        Next

                        If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                        DXSplashScreen.SetState("Generando Informe ...")

                        ' Using disposes the workbook even when building it throws.
                        Using objDoc As New Workbook

                        Dim FormatoEuro As String = "#,##0.00 " & Chr(34) & "€" & Chr(34)
                        Dim colorFondoFichaFac As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 255, 255, 201)
                        Dim colorFondoCaracteristicas As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 219, 255, 255)
                        Dim colorFondoArticulos As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 204, 255, 204)
                        Dim colorTextoVERDE As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 81, 197, 139)
                        Dim colorTextoAZUL As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 0, 0, 255)
                        Dim colorTextoROJO As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 255, 0, 0)
                        Dim colorTextoVERDEOSCURO As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 0, 128, 0)
                        Dim ColorTotal As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 153, 204, 255)
                        Dim ColorReferencia As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 255, 255, 201)

                        ' The template comes from the plantillas row whose Codigo is POLAGEPLA.
                        ' First throws if there is no such row, which ends the action in the
                        ' Catch.
                        objDoc.LoadDocument(bd.plantillas.First(Function(x) x.Codigo = "POLAGEPLA").ficheros.Fichero, DocumentFormat.Xlsx)
                        objDoc.Worksheets(0).Cells("C2").Value = "POLIZAS PLAN " & NumPlan.ToString
                        objDoc.Worksheets(0).Cells("C2").Font.Bold = True
                        objDoc.Worksheets(0).Cells("C2").Font.Size = 20
                        ' Output starts at row 5, below the title written in C2.
                        Dim Fila As Integer = 5

                        ' A line belongs to the plan when its PlanLinea, read as a number, lies
                        ' from NumPlan up to but not including NumPlanSiguiente: for plan 24, from
                        ' 24 up to 25.
                        Dim NumPlanSiguiente As Integer = NumPlan + 1        'Siguiente Plan


                        ' The agent's name is looked up again by id for each selected agent. An
                        ' agent with no lines in the plan keeps its header row, and the next agent
                        ' starts on the row just below it.
                        For Each idAgente As Integer In LAgentesIDs.ToList
                            Dim Agente As String = bd.agentes.First(Function(x) x.idAgente = idAgente).Nombre
                            ' Each agent header is merged across A to G, bold and left-aligned.
                            objDoc.Worksheets(0).MergeCells(objDoc.Worksheets(0).Range("A" & Fila.ToString & ":" & "G" & Fila.ToString))
                            objDoc.Worksheets(0).Cells("A" & Fila.ToString).Value = "Agente: " & Agente
                            objDoc.Worksheets(0).Cells("A" & Fila.ToString).Font.Bold = True
                            objDoc.Worksheets(0).Cells("A" & Fila.ToString).Font.Size = 14
                            objDoc.Worksheets(0).Cells("A" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Left

                            Fila += 1

                            ' Groups the agent's rows for the plan by idPlanLinea. The groups come
                            ' from the same filter as the policy query below, so each group has at
                            ' least one policy and every total range covers one row or more.
                            Dim Lineas = bd.vf_polagrextendidas.Where(Function(x) CDbl(x.PlanLinea) >= NumPlan And CDbl(x.PlanLinea) < NumPlanSiguiente And x.idAgente = idAgente).GroupBy(Function(x) x.idPlanLinea)

                            For Each Plan In Lineas.ToList
                                objDoc.Worksheets(0).MergeCells(objDoc.Worksheets(0).Range("A" & Fila.ToString & ":" & "G" & Fila.ToString))
                                ' The line's number and description come from the first row of the
                                ' group.
                                objDoc.Worksheets(0).Cells("A" & Fila.ToString).Value = "Linea: " & Plan(0).PlanLinea & " " & Plan(0).PlanLineaDescripcion
                                objDoc.Worksheets(0).Cells("A" & Fila.ToString).Font.Bold = True
                                objDoc.Worksheets(0).Cells("A" & Fila.ToString).Font.Size = 14
                                objDoc.Worksheets(0).Cells("A" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Left


                                Fila += 1

                                ' Queries the same filter again, narrowed to this line's key and
                                ' ordered by policy number, instead of reusing the grouped rows.
                                Dim Polizas = bd.vf_polagrextendidas.Where(Function(x) CDbl(x.PlanLinea) >= NumPlan And CDbl(x.PlanLinea) < NumPlanSiguiente And x.idAgente = idAgente And x.idPlanLinea = Plan.Key).OrderBy(Function(x) x.poliza)

                                ' One row of bordered, right-aligned captions for columns A to F
                                ' sits above the policy rows.
                                objDoc.Worksheets(0).Cells("A" & Fila.ToString).Value = "POLIZA"
                                objDoc.Worksheets(0).Cells("A" & Fila.ToString).Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)
                                objDoc.Worksheets(0).Cells("A" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                                objDoc.Worksheets(0).Cells("B" & Fila.ToString).Value = "ASEGURADO"
                                objDoc.Worksheets(0).Cells("B" & Fila.ToString).Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)
                                objDoc.Worksheets(0).Cells("B" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                                objDoc.Worksheets(0).Cells("C" & Fila.ToString).Value = "PRIMA COMERCIAL NERA"
                                objDoc.Worksheets(0).Cells("C" & Fila.ToString).Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)
                                objDoc.Worksheets(0).Cells("C" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                                objDoc.Worksheets(0).Cells("D" & Fila.ToString).Value = "INCENTIVOS"
                                objDoc.Worksheets(0).Cells("D" & Fila.ToString).Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)
                                objDoc.Worksheets(0).Cells("D" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                                objDoc.Worksheets(0).Cells("E" & Fila.ToString).Value = "COMISION "
                                objDoc.Worksheets(0).Cells("E" & Fila.ToString).Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)
                                objDoc.Worksheets(0).Cells("E" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                                objDoc.Worksheets(0).Cells("F" & Fila.ToString).Value = "TOTAL COMISION"
                                objDoc.Worksheets(0).Cells("F" & Fila.ToString).Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)
                                objDoc.Worksheets(0).Cells("F" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right


                                Fila += 1
                                ' FilaInicio marks the first policy row, so the total formulas can
                                ' span from it to the last policy row.
                                Dim FilaInicio As Integer = Fila

                                For Each Poliza As vf_polagrextendidas In Polizas

                                    objDoc.Worksheets(0).Cells("A" & Fila.ToString).Value = Poliza.poliza
                                    objDoc.Worksheets(0).Cells("A" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                                    objDoc.Worksheets(0).Cells("B" & Fila.ToString).Value = Poliza.Asegurado
                                    objDoc.Worksheets(0).Cells("B" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                                    ' Amounts go through Double.Parse, so a value that cannot be
                                    ' parsed throws and ends the whole report in the Catch.
                                    objDoc.Worksheets(0).Cells("C" & Fila.ToString).Value = Double.Parse(Poliza.primaComercialNeta)
                                    objDoc.Worksheets(0).Cells("C" & Fila.ToString).NumberFormat = FormatoEuro
                                    objDoc.Worksheets(0).Cells("C" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                                    objDoc.Worksheets(0).Cells("D" & Fila.ToString).Value = Double.Parse(Poliza.comisionesIncentivoAgente)
                                    objDoc.Worksheets(0).Cells("D" & Fila.ToString).NumberFormat = FormatoEuro
                                    objDoc.Worksheets(0).Cells("D" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                                    objDoc.Worksheets(0).Cells("E" & Fila.ToString).Value = Double.Parse(Poliza.comisionesComisionAgente)
                                    objDoc.Worksheets(0).Cells("E" & Fila.ToString).NumberFormat = FormatoEuro
                                    objDoc.Worksheets(0).Cells("E" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                                    objDoc.Worksheets(0).Cells("F" & Fila.ToString).Value = Double.Parse(Poliza.comisionesComisionAgente + Poliza.comisionesIncentivoAgente)
                                    objDoc.Worksheets(0).Cells("F" & Fila.ToString).NumberFormat = FormatoEuro
                                    objDoc.Worksheets(0).Cells("F" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                                    Fila += 1

                                Next

                                ' The totals row sits directly under the last policy. Example:
                                ' line header on row 6, captions on row 7 and three policies on
                                ' rows 8 to 10 put the totals on row 11.
                                objDoc.Worksheets(0).Cells("B" & Fila.ToString).Value = "TOTAL:"
                                objDoc.Worksheets(0).Cells("B" & Fila.ToString).Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)
                                objDoc.Worksheets(0).Cells("B" & Fila.ToString).Font.Bold = True
                                objDoc.Worksheets(0).Cells("B" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                                ' Each total is a formula over FilaInicio to Fila - 1. In the
                                ' example above it spans C8 to C10, and the same rows are used for
                                ' columns D, E and F.
                                objDoc.Worksheets(0).Cells("C" & Fila.ToString).Formula = "=suma(C" & FilaInicio.ToString & ":" & "C" & (Fila - 1).ToString & ")"
                                objDoc.Worksheets(0).Cells("C" & Fila.ToString).NumberFormat = FormatoEuro
                                objDoc.Worksheets(0).Cells("C" & Fila.ToString).Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)
                                objDoc.Worksheets(0).Cells("C" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                                objDoc.Worksheets(0).Cells("C" & Fila.ToString).Font.Bold = True

                                objDoc.Worksheets(0).Cells("D" & Fila.ToString).Formula = "=suma(D" & FilaInicio.ToString & ":" & "D" & (Fila - 1).ToString & ")"
                                objDoc.Worksheets(0).Cells("D" & Fila.ToString).NumberFormat = FormatoEuro
                                objDoc.Worksheets(0).Cells("D" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                                objDoc.Worksheets(0).Cells("D" & Fila.ToString).Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)
                                objDoc.Worksheets(0).Cells("D" & Fila.ToString).Font.Bold = True

                                objDoc.Worksheets(0).Cells("E" & Fila.ToString).Formula = "=suma(E" & FilaInicio.ToString & ":" & "E" & (Fila - 1).ToString & ")"
                                objDoc.Worksheets(0).Cells("E" & Fila.ToString).NumberFormat = FormatoEuro
                                objDoc.Worksheets(0).Cells("E" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                                objDoc.Worksheets(0).Cells("E" & Fila.ToString).Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)
                                objDoc.Worksheets(0).Cells("E" & Fila.ToString).Font.Bold = True

                                objDoc.Worksheets(0).Cells("F" & Fila.ToString).Formula = "=suma(F" & FilaInicio.ToString & ":" & "F" & (Fila - 1).ToString & ")"
                                objDoc.Worksheets(0).Cells("F" & Fila.ToString).NumberFormat = FormatoEuro
                                objDoc.Worksheets(0).Cells("F" & Fila.ToString).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                                objDoc.Worksheets(0).Cells("F" & Fila.ToString).Borders.SetAllBorders(System.Drawing.Color.Black, BorderLineStyle.Thin)
                                objDoc.Worksheets(0).Cells("F" & Fila.ToString).Font.Bold = True


                                ' Leaves two empty rows before the next line or agent. In the
                                ' example above, the next line header lands on row 14.
                                Fila += 3
                            Next
                        Next

                        ' Writes the saved bytes to the chosen path, replacing any existing file.
                        ' Process.Start then opens the file with the application associated with
                        ' xlsx.
                        File.WriteAllBytes(archivo.FileName, objDoc.SaveDocument(DocumentFormat.Xlsx))
                        Process.Start(archivo.FileName)
                        End Using


                        ' On success the splash closes only here; on failure the Catch closes it.
                        If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                    End If


                Catch ex As Exception
                    ' The splash is closed first so the message box is not hidden behind it.
                    If DXSplashScreen.IsActive Then DXSplashScreen.Close()
                    DXMessageBox.Show(ex.Message, "Atención")
                End Try
        End Select
    End Sub
    Private Sub ucListadoPolAgrAgePlan_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar

    End Sub
End Class
