' Lists bank statements for a date range and text filter, and imports statement files into the
' database. Searches go through ObtieneExtractosAsync, which reads the filter controls and calls
' ObtieneExtractos to query the context held in the bd field. The import action reads a
' fixed-width file line by line: an 11 record opens a statement, 22 records add movements to it,
' and 23 records extend the last movement's detail. All imported rows are kept in a separate
' context, bdLoc, and saved in one call, after which the grid is reloaded from bd.
Imports System.ComponentModel
Imports tsWPF
Imports bdGestionSeltefen
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports System.Threading.Tasks
Imports System.Data.Objects.SqlClient
Imports System.Data.SqlClient
Imports DevExpress.Mvvm.Native
Imports tsl5.Extensiones
Imports System.Linq.Dynamic

Public Class ucExtractosBancarios
    Inherits tsUserControl


#Region "Funcionalidad General"
    ''' <summary>
    ''' Set by ObtieneBD and used by permissions, searches and the IBAN lookup during import; it is
    ''' not the context that receives imported rows.
    ''' </summary>
    Private bd As gestionseltefenEntities
    Public Overrides Sub EstableceTitulo()
        Me.docpanel.Caption = "Extractos Bancarios"
    End Sub
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            Return "ExtractosBancarios"
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Extracto Bancario"
        End Get
    End Property
    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "extractosbancarios"
        End Get
    End Property

    ''' <summary>
    ''' Offers one action whose idAccion of 1 is the value EjecutarAccion handles in its Case 1, and
    ''' preselects it.
    ''' </summary>
    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Dim Acciones As New List(Of Accion)
        Acciones.Add(New Accion() With {.idAccion = 1, .Descripcion = "LEE FICHERO DE EXTRACTO"})
        Me.ContenedorAplicacion.cbAcciones.ItemsSource = Acciones
        If Acciones.Count > 0 Then
            Me.ContenedorAplicacion.beAcciones.EditValue = Acciones.First().idAccion
        End If
    End Sub
    ''' <summary>
    ''' Default search range runs from four months ago to now, e.g. from 10 January to 10 May.
    ''' </summary>
    Public Overrides Sub Cargado()
        Me.deFechaInicio.EditValue = Now.AddMonths(-4)
        Me.deFechaFin.EditValue = Now
    End Sub

    ''' <summary>
    ''' Loads nothing on its own; the grid fills only when a search runs or an import finishes.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion
        Return Comun.EstadosAplicacion.Actualizando
    End Function
    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    ''' <summary>
    ''' Reads the bd field, so it depends on ObtieneBD having set it. The Nuevos flag is cleared on
    ''' the permissions returned for AP.CONTABILIDAD.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim per = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.CONTABILIDAD", bdGestionSeltefen.Utilidades.dsc.idUsuario)
        per.Nuevos = False
        Return per
    End Function
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Both date bounds apply to FechaInicial: the start is inclusive and the end is exclusive, so
    ''' a statement starting exactly at FechaFin is left out. Empty search text or a null date skips
    ''' that filter.
    ''' </summary>
    Public Function ObtieneExtractos(ByRef DataContext As Object, BackGround As Boolean, TextoBusqueda As String, FechaInicio As Date?, FechaFin As Date?) As List(Of extractosbancarios)
        Dim Reintentos As Integer = 0
        Dim ex As IQueryable(Of extractosbancarios)
        ' Only building the query is retried, up to four attempts; ToList runs after the loop.
        ' After the fourth failure the error is passed on to the caller.
        While True
            Try
                ex = bd.extractosbancarios.Include("cajas").AsQueryable
                If TextoBusqueda <> "" Then
                    Dim Parametros(0) As Object
                    ' Builds a Dynamic LINQ expression from the search text over idExtracto and
                    ' the related caja's Descripcion and IBAN, joined with "and".
                    Dim Expresion As String = tsWPF.Utilidades.Varias.GeneraExpresionBusqueda(TextoBusqueda, {"idExtracto"}, {"cajas.Descripcion", "cajas.IBAN"}, Nothing, Nothing, "and")
                    ex = ex.Where(Expresion, Parametros)
                End If
                If FechaInicio.HasValue Then ex = ex.Where(Function(x) x.FechaInicial >= FechaInicio.Value)
                If FechaFin.HasValue Then ex = ex.Where(Function(x) x.FechaInicial < FechaFin.Value)
                Exit While
            Catch exec As Exception
                Reintentos += 1
                If Reintentos > 3 Then
                    Throw
                End If
            End Try
        End While
        If ex IsNot Nothing Then
            ' The query is deferred until here, so database errors during the fetch reach the
            ' caller directly.
            Return ex.ToList()
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Opens the detail view for the statement in the grid's current row.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles Me.Enlazar
        Dim idExtracto As Integer = CType(Me.gc.CurrentItem, extractosbancarios).idExtracto
        FuncionesDinamicas.AbrirAp(New ucExtractoBancario(idExtracto), "")
    End Sub

    ''' <summary>
    ''' Passes Background as False, so the search runs on the UI thread behind a splash screen.
    ''' </summary>
    Private Sub BtBuscar_Click(sender As Object, e As Windows.RoutedEventArgs)
        ObtieneExtractosAsync(bd, False)
    End Sub


    Private Sub ucExtractosBancarios_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
        Try
            Select Case idAccion
                Case 1 ' Leer Fichero de Extracto
                    ' Imported rows go into this separate context, so pending additions are
                    ' dropped with it when it is disposed after a failure.
                    Dim bdLoc As gestionseltefenEntities = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
                    Dim Linea As Integer
                    Dim reader As System.IO.TextReader = Nothing
                    Try
                        Dim Dlg As New Microsoft.Win32.OpenFileDialog
                        Dlg.CheckPathExists = True
                        Dlg.Filter = "Archivos|*.*"
                        ' A cancelled dialog ends the action without reading or saving anything.
                        If Dlg.ShowDialog Then
                            DXSplashScreen.Show(Of SplashScreenJalberen)(System.Windows.WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                            DXSplashScreen.SetState("Leyendo Extractos ...")
                            Dim extracto As extractosbancarios = Nothing
                            Dim linc As movimientosbancarios = Nothing
                            reader = New IO.StreamReader(Dlg.FileName)
                            Dim txt As String = reader.ReadLine()
                            ' Linea counts every physical line, blank ones included, so the number
                            ' in an error message matches the file.
                            Linea = 1
                            Do While Not txt Is Nothing
                                ' Blank lines are skipped, and record types other than 11, 22 and
                                ' 23 are ignored. A non-blank line shorter than two characters
                                ' makes Substring throw, and that error is reported with its line
                                ' number.
                                If txt.Trim <> "" Then
                                    Select Case txt.Substring(0, 2)
                                        Case "11"
                                            ' Padding to 80 characters keeps the substrings below,
                                            ' which reach column 80, from throwing on short lines.
                                            txt = txt.PadRight(80, " ")
                                            Dim Entidad As String = txt.Substring(2, 4).Trim.PadLeft(4, "0")
                                            Dim Oficina As String = txt.Substring(6, 4).Trim.PadLeft(4, "0")
                                            Dim Cuenta As String = txt.Substring(10, 10).Trim.PadLeft(10, "0")
                                            Dim FechaInicial As String = txt.Substring(20, 6)
                                            Dim FechaFinal As String = txt.Substring(26, 6)
                                            Dim Signo As String = txt.Substring(32, 1)
                                            Dim Saldo As String = txt.Substring(33, 14)
                                            Dim CodMoneda As String = txt.Substring(47, 3)
                                            Dim Modalidad As String = txt.Substring(50, 1)
                                            Dim FechaHora As String = txt.Substring(51, 26)
                                            Dim CodEstado As String = txt.Substring(77, 3)
                                            ' The control digits come from entity, office and
                                            ' account, and the Spanish IBAN is built from all four
                                            ' parts to find the matching caja.
                                            Dim DC As String = tsl5.Bancos.Genericas.CalcularDigitoControlBancario(CInt(Entidad), CInt(Oficina), CDbl(Cuenta))
                                            Dim IBAN As String = tsl5.Bancos.Genericas.CalcularIBAN("ES", Entidad, Oficina, DC, Cuenta)
                                            ' First throws if no caja has that IBAN, which aborts
                                            ' the whole import. Only the integer key is copied, so
                                            ' bd and bdLoc never share an entity.
                                            Dim idCaja As Integer = (From x In bd.cajas Where x.IBAN = IBAN).First.idCaja
                                            extracto = New extractosbancarios
                                            bdLoc.extractosbancarios.AddObject(extracto)
                                            With extracto
                                                .idCaja = idCaja
                                                .FechaInicial = ("20" & FechaInicial).FechaStringADate(True)
                                                .FechaFinal = ("20" & FechaFinal).FechaStringADate(True)
                                                .FechaLectura = Now()
                                                ' The balance holds 14 digits in cents, so
                                                ' "00000000123456" becomes 1234.56. A sign of "1"
                                                ' makes it -1234.56, and any other sign leaves it
                                                ' positive.
                                                .SaldoAnterior = Math.Round(Double.Parse(Saldo) / 100, 2) * If(Signo = "1", -1, 1)
                                                .idUsuario = bdGestionSeltefen.Utilidades.dsc.idUsuario
                                            End With
                                        Case "22"
                                            ' A 22 record also needs an earlier 11 record, because
                                            ' extracto starts as Nothing.
                                            txt = txt.PadRight(80, " ")
                                            Dim FechaOperacion As String = txt.Substring(2, 4)
                                            Dim FechaValor As String = txt.Substring(6, 4)
                                            Dim CodigoConcepto As String = txt.Substring(10, 6)
                                            Dim ComplementoFechaValor As String = txt.Substring(16, 6)
                                            Dim opcion As String = txt.Substring(22, 2)
                                            Dim ConceptoPropio As String = txt.Substring(24, 3)
                                            Dim signo As String = txt.Substring(27, 1)
                                            Dim Importe As String = txt.Substring(28, 14)
                                            Dim NumeroDocumento As String = txt.Substring(42, 10)
                                            Dim Referencia1 As String = txt.Substring(52, 12)
                                            Dim Detalles As String = txt.Substring(64, 16)
                                            linc = New movimientosbancarios
                                            ' Each movement is attached to the most recent 11
                                            ' record, so a file holding several statements splits
                                            ' its movements among them.
                                            extracto.movimientosbancarios.Add(linc)
                                            With linc
                                                ' Dates are built by prefixing "20" to six
                                                ' characters and converting them with
                                                ' FechaStringADate(True).
                                                .FechaOperacion = ("20" & CodigoConcepto).FechaStringADate(True)
                                                .FechaValor = ("20" & ComplementoFechaValor).FechaStringADate(True)
                                                .CodigoConcepto = opcion
                                                .ConceptoPropio = ConceptoPropio
                                                ' Uses the same cents-and-sign rule as the balance:
                                                ' "00000000005000" with sign "1" gives -50.00.
                                                .Importe = Math.Round(Double.Parse(Importe) / 100, 2) * If(signo = "1", -1, 1)
                                                .NumeroDocumento = NumeroDocumento
                                                .Detalle = Detalles.Trim
                                                .ReferenciaBanco = Referencia1
                                            End With
                                        Case "23"
                                            ' Like 11 and 22, this record is padded to 80
                                            ' characters. It also needs
                                            ' an earlier 22 record, because linc starts as
                                            ' Nothing.
                                            txt = txt.PadRight(80, " ")
                                            Dim TipoConcepto As String = txt.Substring(2, 2)
                                            Dim Concepto1 As String = txt.Substring(4, 38)
                                            ' The second concept takes columns 42 to 79, the last
                                            ' 38 characters of the padded line.
                                            Dim Concepto2 As String = txt.Substring(4 + 38, 38)
                                            With linc
                                                ' Each 23 record appends to the detail, so
                                                ' consecutive 23 records accumulate on the same
                                                ' movement.
                                                .Detalle += " " & (Concepto1 & " " & Concepto2).Trim
                                            End With
                                    End Select
                                End If
                                txt = reader.ReadLine()
                                Linea += 1
                            Loop
                            ' Every statement and movement in the file is saved in one call at the
                            ' end. An error on any line leaves nothing saved, and bdLoc is
                            ' disposed.
                            bdLoc.SaveChanges()
                            reader.Close()
                            ' Reloads the grid from bd with the current filters so the new
                            ' statements appear if they fall in range.
                            ObtieneExtractosAsync(bd, False)
                            If DXSplashScreen.IsActive Then
                                DXSplashScreen.Close()
                            End If
                        End If
                    Catch ex As Exception
                        If DXSplashScreen.IsActive Then
                            DXSplashScreen.Close()
                        End If
                        ' Adds the line number to the error, e.g. "Error en la Línea 5 ...". Linea
                        ' is 0 if the failure happens before the first line is read, and the outer
                        ' handler shows the message.
                        Throw New Exception($"Error en la Línea {Linea.ToString} { ex.Message}", ex)
                    Finally
                        If reader IsNot Nothing Then reader.Close()
                        bdLoc.Dispose()
                    End Try
            End Select
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

#End Region

#Region "codigo Inicial"


#End Region

#Region "Asíncronas"
    ''' <summary>
    ''' With Background set, the query runs on a pool thread and the container is disabled. Without
    ''' it, a splash screen is shown and the query runs on the UI thread. The Finally block
    ''' re-enables the container and closes the splash screen in both cases.
    ''' </summary>
    Public Async Sub ObtieneExtractosAsync(bd As gestionseltefenEntities, Background As Boolean)
        Try
            Dim ex As List(Of extractosbancarios) = New List(Of extractosbancarios)
            ' The control values are read here, on the UI thread, so the background task never
            ' touches WPF controls.
            Dim TextoBusqueda As String = Me.teBusqueda.Text.Trim
            Dim FechaInicio As Date? = DirectCast(Me.deFechaInicio.EditValue, Date?)
            Dim FechaFin As Date? = DirectCast(Me.deFechaFin.EditValue, Date?)
            If Background Then
                Me.ContenedorAplicacion.IsEnabled = False
                Await Task.Run(Sub() ex = Me.ObtieneExtractos(bd, Background, TextoBusqueda, FechaInicio, FechaFin))
            Else
                If Not DXSplashScreen.IsActive Then
                    DXSplashScreen.Show(Of SplashScreenJalberen)(System.Windows.WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
                End If
                DXSplashScreen.SetState("Buscando Extractos ...")
                ex = Me.ObtieneExtractos(bd, Background, TextoBusqueda, FechaInicio, FechaFin)
            End If
            ' The grid and the control's DataContext share the same list instance.
            Me.gc.ItemsSource = ex
            Me.DataContext = ex
        Catch EXC As Exception
            ' The splash screen is closed before the message box appears; the Finally block closes
            ' it again only if it is still active.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(EXC.Message, "Error")
        Finally
            Me.ContenedorAplicacion.IsEnabled = True
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
        End Try


    End Sub


#End Region


End Class
