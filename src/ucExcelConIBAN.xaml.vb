' Lets the user pick an .xlsx file, looks up each policy number listed in a chosen column and
' sheet, and writes the matching IBAN into another column. EstableceDCPrincipal offers a single
' action, and EjecutarAccion runs it with the column letters and sheet number typed into the
' form's text boxes. RellenaExcelPremiadosZurichBD queries its own database context, leaves the
' source file untouched and writes the result to a new "_Relleno" file. It then opens that file.
' Errors are shown in a message box after the splash screen is closed.
Imports tsWPF.ToolTips
Imports tsWPF.Misc
Imports DevExpress.Spreadsheet
Imports System.IO
Imports System.Diagnostics
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.DocumentViewer
Imports tsWPF.Comun
Imports tsWPF

Partial Public Class ucExcelConIBAN
    Inherits tsWPF.tsUserControl
    ''' <summary>
    ''' Assigned by ObtieneBD and read by ObtienePermisos, so ObtieneBD must run before permissions
    ''' are requested.
    ''' </summary>
    Private bd As bdGestionSeltefen.gestionseltefenEntities


#Region "TITULO PANEL"
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "ExcelConIBAN"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Excel Con IBAN"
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
        docpanel.Caption = "Rellenar Excel con IBAN"
    End Sub
    Public Overrides Sub Cargado()

    End Sub
    ''' <summary>
    ''' The only action registered has id 1, which is the single case handled in EjecutarAccion. It
    ''' is preselected so the user can run it straight away.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Dim lstAcciones As New List(Of Accion)
        lstAcciones.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR EXCEL"})

        ContenedorAplicacion.cbAcciones.ItemsSource = lstAcciones
        ContenedorAplicacion.beAcciones.EditValue = lstAcciones.First.idAccion

        Return Comun.EstadosAplicacion.Manual
    End Function
#End Region

#Region "BD Y PERMISOS"
    Public Overrides Function ObtieneBD() As Object
        bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False)
        Return bd
    End Function
    Public Overrides Function ObtienePermisos() As Permisos
        Dim permiso As Permisos

        permiso = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        ' Delete and create rights are switched off whatever the stored permission grants, since
        ' this panel only produces a file.
        permiso.Eliminar = False
        permiso.Nuevos = False
        Return permiso
    End Function
#End Region
#Region "EjecutarAccion"
    Private Sub ucExcelConIBAN_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion

        Select Case idAccion
            Case 1
                Try
                    Dim openDialog As New Microsoft.Win32.OpenFileDialog
                    openDialog.CheckPathExists = True
                    openDialog.Filter = "Documento .xlsx|*.xlsx"

                    ' ShowDialog returns a nullable Boolean. Cancelling yields False, so nothing
                    ' runs and no splash screen appears.
                    If openDialog.ShowDialog Then ' Muestra el diálogo de selección de archivos.
                        ' El archivo seleccionado está en "openDialog.FileName".


                        If Not DXSplashScreen.IsActive Then
                            DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                        End If
                        DXSplashScreen.SetState("Generando Informe ...")

                        ' CInt throws on empty or non-numeric text in the sheet or character-count
                        ' boxes. The Catch below closes the splash and shows the message before
                        ' any file is read.
                        RellenaExcelPremiadosZurichBD(openDialog.FileName, teColIBAN.Text, teColPoliza.Text, CInt(teNumCaracteres.Text), CInt(teNumHoja.Text))
                    End If

                    If DXSplashScreen.IsActive Then
                        DXSplashScreen.Close()
                    End If
                Catch ex As Exception
                    If DXSplashScreen.IsActive Then
                        DXSplashScreen.Close()
                    End If
                    DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
                End Try

        End Select
    End Sub



#End Region

    Private Sub RellenaExcelPremiadosZurichBD(ruta As String, columnaIban As String, columnaPoliza As String, numeroCaracteres As Integer, numeroHoja As Integer)
        Try
            ' A separate context from the bd field, disposed when the routine ends.
            Using bdCN = bdGestionSeltefen.gestionseltefenEntities.NuevoContextoCN(False)


            Using workbook1 As New Workbook()
            workbook1.LoadDocument(ruta, DocumentFormat.Xlsx)

            Dim Fila As Integer = 2 'Salto la 1

            Dim FilasConError As Integer
            ' La primera va con encabezado
            workbook1.Worksheets(numeroHoja).Cells(columnaIban + "1").Value = "IBAN"

            Dim MensajesMostrar As String = ""

            Do
                ' The policy cell text loses its first three characters and is trimmed, e.g.
                ' "ABC12345 " becomes "12345". Text shorter than three characters, including an
                ' empty row 2, makes Substring throw outside the inner Try, which aborts the whole
                ' run through the outer Catch.
                Dim Poliza As String = workbook1.Worksheets(numeroHoja).Cells(columnaPoliza + Fila.ToString).Value.ToString.Substring(3, workbook1.Worksheets(numeroHoja).Cells(columnaPoliza + Fila.ToString).Value.ToString.Length - 3).Trim
                Try
                    ' Among rows with the same policy number, the one with the lowest
                    ' NumeroSuplemento supplies the IBAN.
                    Dim DBPoliza As bdGestionSeltefen.polizassg = bdCN.polizassg.Where(Function(x) x.NumeroPoliza = Poliza).OrderBy(Function(x) x.NumeroSuplemento).FirstOrDefault
                    ' When no policy matches, the IBAN cell keeps whatever it already held and the
                    ' row is not counted as an error.
                    If DBPoliza IsNot Nothing Then

                        MensajesMostrar = MensajesMostrar + "{""Texto"":"" " + (Fila - 1).ToString + ". Leyendo poliza " + Poliza + """,""Fecha"":""" + Date.Now + """},"
                        workbook1.Worksheets(numeroHoja).Cells(columnaIban + Fila.ToString).Value = DBPoliza.IBAN
                    End If
                Catch ex As Exception
                    ' Only a failing query blanks the cell and counts the row. Processing then
                    ' carries on with the next row.
                    workbook1.Worksheets(numeroHoja).Cells(columnaIban + Fila.ToString).Value = ""
                    FilasConError = FilasConError + 1
                End Try


                Fila = Fila + 1
            Loop Until workbook1.Worksheets(numeroHoja).Cells(columnaPoliza + Fila.ToString).Value.ToString = ""


            Dim PosPunto As Integer = ruta.LastIndexOf(".")
            ' "_Relleno" is inserted before the last dot, e.g. "C:\datos\lista.xlsx" becomes
            ' "C:\datos\lista_Relleno.xlsx".
            Dim NuevaRuta As String = ruta.Substring(0, PosPunto) + "_Relleno" + ruta.Substring(PosPunto)
            File.WriteAllBytes(NuevaRuta, workbook1.SaveDocument(DocumentFormat.Xlsx))

            Process.Start(NuevaRuta)
            If FilasConError > 0 Then
                ' The splash is closed first so it doesn't cover the warning box.
                If DXSplashScreen.IsActive Then
                    DXSplashScreen.Close()
                End If
                DevExpress.Xpf.Core.DXMessageBox.Show("No se pudo obtener el IBAN de " & FilasConError.ToString & " líneas, que se han dejado en blanco.", "Atención")
            End If
            End Using
            End Using

        Catch ex As Exception
            ' The exception is handled here, so the caller's Catch never sees errors raised inside
            ' this routine.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub
End Class
