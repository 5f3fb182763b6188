' Lets the user pick one or more Excel workbooks and reads receipt codes down one column of a
' chosen sheet. It builds a single regularization agent settlement with one line per matched
' receipt, and shows those receipts in the grid. The action handler opens a new context,
' increments a general counter enumeration and saves it at once. It then adds the settlement to
' that same context and hands the context to Contexto, so the container's save button persists it.
' AntesGuardar opens a splash screen that DespuesGuardar closes after clearing the grid.
Imports System.Windows
Imports System.Data.Objects
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Core
Imports tsWPF
Imports bdGestionSeltefen.vf_recibosextendidos
Imports DevExpress.Spreadsheet
Imports bdGestionSeltefen.Utilidades
Imports tsl5
Imports tsWPF.Comun

Public Class ucRegularizaRecibosDesdeExcel

    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "ucRegularizaRecibosDesdeExcel"
        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Recibos"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return ""
        End Get
    End Property
    Private bd As gestionseltefenEntities

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

    End Sub

    Public Overrides Sub EstableceTitulo()
        docpanel.Caption = "Regulariza Recibos desde Excel"
    End Sub

    Public Overrides Sub Cargado()
        ' The settlement built by the action is only written when the container saves, so the save
        ' button must be visible.
        ContenedorAplicacion.btGuardar.IsVisible = True
    End Sub

    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As tsWPF.Comun.EstadosAplicacion

        Dim acciones As New List(Of tsWPF.Accion)
        ' Only one action is offered; its id 1 is the case handled in EjecutarAccion.
        acciones.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "CARGA EXCEL DE RECIBOS A REGULARIZAR"})

        ContenedorAplicacion.cbAcciones.ItemsSource = acciones
        ContenedorAplicacion.beAcciones.EditValue = acciones.First.idAccion

        Return tsWPF.Comun.EstadosAplicacion.nActualizacionAutomatica
    End Function


    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto()
        Return bd
    End Function


    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Rights come from the "AP.SEG-GENERALES" entry for the current user; deleting and
        ' creating records are then switched off regardless of that entry.
        Dim permisosUC As tsWPF.Permisos = Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", dsc.idUsuario)
        permisosUC.Eliminar = False
        permisosUC.Nuevos = False
        Return permisosUC

    End Function

    Private Sub ucRegularizaRecibosDesdeExcel_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Try


            Select Case idAccion
                Case 1
                    Dim op As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog
                    op.CheckPathExists = True
                    op.Filter = "Documentos Excel|*.xlsx;*.xls"
                    op.Multiselect = True

                    Dim cnfichero As Boolean = False

                    Dim resp = op.ShowDialog
                    ' ShowDialog returns a nullable Boolean, so this branch runs only when the
                    ' user confirms the dialog.
                    If resp = True Then
                        Dim ficheros() As String = op.FileNames

                        DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                        DXSplashScreen.SetState("Leyendo Ficheros excel ...")

                        ' The sheet number is used as the Worksheets index; the column text is
                        ' joined to a row number to build a cell address, e.g. "B" and 2 give
                        ' "B2".
                        Dim NumeroHoja As Integer = CInt(teNumHoja.EditValue.ToString)
                        Dim CodigoRecibo As String = teColCodigoRecibo.EditValue.ToString

                        bd = gestionseltefenEntities.NuevoContextoCN()

                        ' The counter is incremented and saved before any file is read, so that
                        ' change is committed even if reading later fails.
                        Dim numgen = (From x In bd.enumeraciones Where x.Codigo = "CONT.NUMGEN").First
                        numgen.ValorNumerico1 += 1
                        bd.SaveChanges()
                        ' Handing this context to Contexto is what lets the container's save
                        ' persist the new settlement and its lines.
                        Contexto = bd

                        ' First throws if the enumeration is absent, which ends up in the Catch
                        ' below.
                        Dim idAcREGUL As Integer = (From x In bd.enumeraciones Where x.Codigo = "TIPLIQAG.REGUL").First.idEnumeracion

                        Dim ahora As Date = AhoraMysql(bd)

                        Dim Recibos As New List(Of vf_recibosextendidos)

                        Dim Liq As New liquidacionesagentes With {.idTipoLiquidacion = idAcREGUL, .Fecha = ahora, .ReferenciaHP = "*NUEVO*"}
                        bd.liquidacionesagentes.AddObject(Liq)

                        For Each fichero In ficheros


                            Using MiEXcel As New Workbook
                            MiEXcel.LoadDocument(fichero)

                            ' Reading starts at row 2, so row 1 is treated as a header.
                            Dim fila As Integer = 2
                            Do
                                Dim cr As String

                                ' The cell text is uppercased before it is compared with
                                ' CodigoRecibo.
                                cr = MiEXcel.Worksheets(NumeroHoja).Cells(CodigoRecibo & fila.ToString).Value.ToString.ToUpper


                                ' First throws when no receipt has this code, which aborts the
                                ' whole load through the Catch.
                                Dim rec = (From x In bd.vf_recibosextendidos Where x.CodigoRecibo = cr).First


                                ' Each line's amount is the receipt's LiquidoCia; a code repeated
                                ' in the sheet adds a repeated line.
                                Dim liquidacionRecibo As New liquidacionesagenterecibos With {.idRecibo = rec.idRecibo, .Importe = rec.LiquidoCia}
                                Liq.liquidacionesagenterecibos.Add(liquidacionRecibo)

                                Recibos.Add(rec)

                                ' The first data row is always read, and reading stops at the
                                ' first empty cell in the column. With codes in B2 to B4 and B5
                                ' empty, three receipts are read.
                                fila += 1
                            Loop Until MiEXcel.Worksheets(NumeroHoja).Cells(CodigoRecibo & fila.ToString).Value.ToString = ""
                            End Using


                        Next

                        ' The grid lists the receipts from every chosen file, in reading order.
                        gc.ItemsSource = Recibos





                        DXSplashScreen.Close()

                    End If

            End Select

        Catch ex As Exception
            ErrorNoControladoAp(Me, ex)

            ' The error may happen before the splash is shown, so it is closed only if it is
            ' active.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If

            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    Private Sub ucRegularizaRecibosDesdeExcel_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable, EliminacionManual As Integer) Handles Me.AntesGuardar

        DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
        DXSplashScreen.SetState("Guardando Cambios ...")

    End Sub


    Private Sub ucRegularizaRecibosDesdeExcel_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar

        ' Clearing the grid after saving leaves no receipts on screen from the settlement just
        ' stored.
        gc.ItemsSource = Nothing

        If DXSplashScreen.IsActive Then
            DXSplashScreen.Close()
        End If

    End Sub


    Friend Class EntidadAActualizar

        Public Property RazonSocial As String
        Public Property CIF As String
        Public Property Telefono1 As String
        Public Property Telefono2 As String
        Public Property Email As String
        Public Property MensajeError As String

    End Class


End Class
