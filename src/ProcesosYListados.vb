' Runs three user-triggered jobs: sending reminder emails for mandates not yet received, exporting
' one agent's policies to a CSV file, and filling an AXA receipt spreadsheet with each receipt's
' status. Each job shows a splash screen while it works and closes it on success or in its catch
' block. Errors are logged through FuncionesDinamicas.ErrorNoControladoAp and then shown to the
' user. CampoCsv quotes the text fields of the CSV export so that separators or quotes inside the
' data do not break its columns.
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports tsWPF
Imports System.IO
Imports DevExpress.Data.Filtering
Imports tsl5
Imports bdGestionSeltefen
Imports System.Text
Imports DevExpress.Spreadsheet
Imports Microsoft.Win32
Imports System.Linq.Dynamic
Imports System.Math
Imports ProcesosEIAC_V6
Imports ProcesosEIAC_V5
Imports DevExpress.XtraReports.UI
Imports System.Data.Objects.DataClasses
Imports System.Windows
Imports bd = bdGestionSeltefen
Imports utl = tsl5.Utilidades
Imports aux = AccesoWSZurichDocumentos.Schemas
Imports wb = AccesoWSZurichDocumentos.Soap.WsZurichDocumentos
Imports DevExpress.XtraReports.Parameters

Partial Public Class ProcesosYListados



    ''' <summary>
    ''' Asks for confirmation, then hands all of the work to
    ''' polizassg.GeneraEmailsMandatosSinRecibir with the current user's id and shows the summary
    ''' string that call returns.
    ''' </summary>
    Public Shared Sub GeneraEmailsMandatosSinRecibir()
        Try
            If DXMessageBox.Show("Atención, Se enviarán correos reclamando a los agentes/subagentes mandatos no recibidos ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                DXSplashScreen.Show(Of SplashScreenJalberen)(startLocation:=WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Generando Correos ...")

                Dim Resultado As String = polizassg.GeneraEmailsMandatosSinRecibir(bd.Utilidades.dsc.idUsuario)

                DXSplashScreen.Close()

                Call DXMessageBox.Show(Resultado, "Atención")
            End If
        Catch ex As Exception
            ' The exception may occur before the splash screen opens or after it closes, so the
            ' IsActive check avoids closing a splash that is not showing.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            FuncionesDinamicas.ErrorNoControladoAp("GeneraEmailsMandatosSinRecibir", ex)
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Lists the agent's policies with a policy number, no FechaBaja, and a FechaEfecto inside the
    ''' chosen range, writes them as a semicolon-separated CSV in the temporary folder, and opens
    ''' the file.
    ''' </summary>
    Public Shared Sub GeneraExcelPolizasPorIdAgente(idAgente As Integer)

        Try

            Using Bd As gestionseltefenEntities = gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)

            ' Proposes the current month up to today as the range, for example 1 March to 17 March
            ' when run on 17 March.
            Dim fini As Date? = New Date(Now.Year, Now.Month, 1)
            Dim ffin As Date? = Today

            Dim dx As dxwIntervaloFechas
            Dim ret As Boolean? = Nothing

            ' Reopens the dialog until the user cancels or accepts with both dates filled; If(ret,
            ' False) treats a Nothing result as a cancel.
            Do
                dx = New dxwIntervaloFechas(fini, ffin, "Introduzca intervalo de Fechas", False, False)
                ret = dx.ShowDialog()
            Loop Until If(ret, False) = False OrElse (dx.FechaInicial.HasValue And dx.FechaFinal.HasValue)

            If ret Then

                fini = dx.FechaInicial
                ffin = dx.FechaFinal

                DXSplashScreen.Show(Of SplashScreenJalberen)(startLocation:=WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Generando Listado ...")

                Dim Polizas As List(Of polizassg)

                ' The list is read inside the Using block, so the loop below still runs while the
                ' context is open when it reads other related entities.
                Polizas = (From x As polizassg In Bd.polizassg.Include("enumeraciones2").Include("entidadespolizas.entidades")
                           Where x.FechaEfecto >= fini AndAlso
                           x.FechaEfecto <= ffin AndAlso
                           x.NumeroPoliza IsNot Nothing AndAlso
                           x.FechaBaja Is Nothing AndAlso
                           x.idAgente = idAgente).ToList

                ' First throws if no agent has this id; the catch block reports that error.
                Dim Agente As String = (From x As agentes In Bd.agentes Where x.idAgente = idAgente).First().Nombre

                ' Only the years of the range go into the name, so 1 March 2024 to 17 March 2024
                ' gives "Pólizas <agent> 2024-2024.csv".
                Dim fichero As String = utl.ObtieneFicheroNoExistente(Comun.RutaTemporal, "Pólizas " & Agente & " " & CType(dx.FechaInicial, Date).Year.ToString() & "-" & CType(dx.FechaFinal, Date).Year.ToString(), "csv")

                Dim sb As New System.Text.StringBuilder

                ' The header and each data row must keep the same columns in the same order,
                ' because a row is positional and has no names of its own.
                sb.AppendLine("DGS Compañía;Número póliza;Solicitud;Número solicitud;Duración;Forma de pago;Estado;Nombre del tomador;Tipo de producto;Producto;Fecha efecto;Fecha anulación;Documento de identidad del tomador;Fecha de nacimiento;Dirección del tomador;Código postal del tomador;Población del tomador;Teléfono del tomador;Email del tomador;Modalidad;Fecha efecto cartera;Descripción del riesgo;Marca;Modelo;Descripción modelo;Uso del vehículo;Valor del vehículo;Peso del vehículo;Número de plazas;Nombre del conductor;NIF del conductor;Fecha carnet del conductor;Nombre del propietario;Nombre del conductor ocasional;Nombre del conductor habitual;Matrícula;Póliza reemplazada;Póliza que reemplaza;IBAN;Titular;Medio de cobro;Motivo de anulación;Colaborador;Clave mediación;Fecha límite temporal;Fecha carnet propietario;Fecha carnet conductor ocasional;Fecha carnet conductor habitual")

                For Each p As polizassg In Polizas

                    ' Columns with no source are written as empty fields. The last field has no
                    ' trailing semicolon, which matches the header. Date and nullable values are
                    ' written without CampoCsv.
                    sb.AppendLine(
   $"{""};" & '"DGS Compañía
 $"{p.NumeroPoliza.ToString()};" &
 $"{""};" & '"Solicitud
 $"{""};" & '"Número solicitud
 $"{CampoCsv(p.enumeraciones3?.Descripcion)};" & '"Duración
 $"{CampoCsv(p.enumeraciones2?.Descripcion)};" & '"Forma de pago
 $"{""};" & '"Estado
 $"{CampoCsv(p.EntidadPolizaTomador?.entidades?.RazonSocial)};" & '"Nombre del tomador
 $"{""};" & '"Tipo de producto
 $"{CampoCsv(p.BienesAsegurados)};" & '"Producto
 $"{p.FechaEfecto.ToString("dd/MM/yyyy")};" & '"Fecha efecto
 $"{p.FechaVencimiento.ToString("dd/MM/yyyy")};" & '"Fecha anulación
 $"{CampoCsv(p.EntidadPolizaTomador?.entidades?.CIF)};" & '"Documento de identidad del tomador
 $"{p.EntidadPolizaTomador?.entidades?.FechaNacimiento};" & '"Fecha de nacimiento
 $"{CampoCsv(p.EntidadPolizaTomador?.entidades?.direcciones1?.Direccion)};" & '"Dirección del tomador
 $"{CampoCsv(p.EntidadPolizaTomador?.entidades?.direcciones1?.CodigoPostal)};" & '"Código postal del tomador
 $"{CampoCsv(p.EntidadPolizaTomador?.entidades?.direcciones1?.municipios?.Nombre)};" & '"Población del tomador
 $"{CampoCsv(p.EntidadPolizaTomador?.entidades?.Telefono1)};" & '"Teléfono del tomador
 $"{CampoCsv(p.EntidadPolizaTomador?.entidades?.Email)};" & '"Email del tomador
 $"{CampoCsv(p.ramos.Descripcion)};" & '"Modalidad
 $"{p.FechaEfecto.ToString("dd/MM/yyyy")};" & '"Fecha efecto cartera
 $"{CampoCsv(p.Coberturas)};" & '"Descripción del riesgo
 $"{CampoCsv(p.BienesAsegurados)};" & '"Marca
 $"{""};" & '"Modelo
 $"{""};" & '"Descripción modelo
 $"{""};" & '"Uso del vehículo
 $"{""};" & '"Valor del vehículo
 $"{""};" & '"Peso del vehículo
 $"{""};" & '"Número de plazas
 $"{CampoCsv(p.EntidadPolizaConductor?.entidades?.RazonSocial)};" & '"Nombre del conductor
 $"{CampoCsv(p.EntidadPolizaConductor?.entidades?.CIF)};" & '"NIF del conductor
 $"{p.EntidadPolizaConductor?.entidades?.FechaExpedicionCarnet};" & '"Fecha carnet del conductor
 $"{CampoCsv(p.EntidadPolizaPropietario?.entidades?.RazonSocial)};" & '"Nombre del propietario
 $"{CampoCsv(p.EntidadPolizaConductorOcasional?.entidades?.RazonSocial)};" & '"Nombre del conductor ocasional
 $"{CampoCsv(p.EntidadPolizaConductor?.entidades?.RazonSocial)};" & '"Nombre del conductor habitual
 $"{CampoCsv(p.Matricula)};" & '"Matrícula
 $"{""};" & '"Póliza reemplazada
 $"{""};" & '"Póliza que reemplaza
 $"{CampoCsv(p.IBAN)};" & '"IBAN
 $"{CampoCsv(p.EntidadPolizaTomador?.entidades?.RazonSocial)};" & '"Titular
 $"{CampoCsv(p.TipoCobro)};" & '"Medio de cobro
 $"{""};" & '"Motivo de anulación
 $"{""};" & '"Colaborador
 $"{""};" & '"Clave mediación
 $"{""};" & '"Fecha límite temporal
 $"{p.EntidadPolizaPropietario?.entidades?.FechaExpedicionCarnet};" & '"Fecha carnet propietario
 $"{p.EntidadPolizaConductorOcasional?.entidades?.FechaExpedicionCarnet};" & '"Fecha carnet conductor ocasional
 $"{p.EntidadPolizaConductor?.entidades?.FechaExpedicionCarnet}") '"Fecha carnet conductor habitual

                Next

                ' The byte order mark lets spreadsheet programs detect UTF-8, so accented header
                ' text such as "Compañía" shows correctly.
                Dim utf8WithBom As New System.Text.UTF8Encoding(True)

                File.WriteAllText(fichero, sb.ToString, utf8WithBom)

                ' Opens the CSV with whatever program the shell associates with the extension.
                Process.Start(fichero)

                If DXSplashScreen.IsActive Then DXSplashScreen.Close()

            End If
            End Using

        Catch ex As Exception
            ' Logs the error and closes any splash that is still open before the message is shown.
            FuncionesDinamicas.ErrorNoControladoAp("GeneraExcelPolizasPorIdAgente", ex)
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Applies the usual CSV quoting. A value containing a semicolon, quote, CR or LF is wrapped in
    ''' quotes, and its inner quotes are doubled, so Calle "Mayor"; 5 becomes "Calle ""Mayor""; 5".
    ''' A Nothing value becomes an empty string through Convert.ToString.
    ''' </summary>
    Private Shared Function CampoCsv(valor As Object) As String
        Dim texto As String = Convert.ToString(valor)
        If texto.IndexOfAny({";"c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            Return """" & texto.Replace("""", """""") & """"
        End If
        Return texto
    End Function

    Public Shared Sub EstableceSituacionExcelAXA()

        Try

            Using bdatos As gestionseltefenEntities = gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)

            Using workbook As New Workbook()
            Dim openFD As New Microsoft.Win32.OpenFileDialog()
            openFD.CheckPathExists = True
            openFD.Filter = "Ficheros Excel|*.xls;*.xlsx"
            Dim result As Boolean? = openFD.ShowDialog()
            If result = True Then
                workbook.LoadDocument(openFD.FileName)

                ' Row 1 holds the headers, so data starts at row 2.
                Dim Fila As Integer = 2

                workbook.Worksheets(0).Cells("V1").Value = "Estado"
                workbook.Worksheets(0).Cells("W1").Value = "Fecha Pago"
                workbook.Worksheets(0).Cells("X1").Value = "Fecha Baja"
                workbook.Worksheets(0).Cells("Y1").Value = "Causa Baja"

                DXSplashScreen.Show(Of SplashScreenJalberen)(startLocation:=WindowStartupLocation.CenterScreen)
                DXSplashScreen.SetState("Rellenando excel ...")

                Do

                    DXSplashScreen.SetState("Rellenando excel fila " & Fila.ToString())

                    ' Builds the receipt code from column I, trimmed and left-padded with zeros to
                    ' 8 characters; a cell holding 12345 gives "0027/00012345".
                    Dim Cmp As String = "0027/" & workbook.Worksheets(0).Cells("I" & Fila.ToString()).Value.ToString().Trim().PadLeft(8, "0"c)

                    ' Runs one database query per spreadsheet row.
                    Dim rec As recibos = (From x As recibos In bdatos.recibos Where x.CodigoRecibo = Cmp).FirstOrDefault

                    If rec IsNot Nothing Then

                        ' Shows the state value's name with its underscores turned into spaces.
                        workbook.Worksheets(0).Cells("V" & Fila.ToString()).Value = rec.Estado.ToString().Replace("_", " ")
                        If rec.FechaPago.HasValue Then workbook.Worksheets(0).Cells("W" & Fila.ToString()).Value = rec.FechaPago.Value.ToString("dd/MM/yyyy")
                        If rec.FechaBaja.HasValue Then workbook.Worksheets(0).Cells("X" & Fila.ToString()).Value = rec.FechaBaja.Value.ToString("dd/MM/yyyy")
                        workbook.Worksheets(0).Cells("Y" & Fila.ToString()).Value = rec.CausaBaja

                    Else

                        ' A receipt that is not found leaves W to Y empty and marks only V, so the
                        ' missing rows are easy to spot.
                        workbook.Worksheets(0).Cells("V" & Fila.ToString()).Value = "** RECIBO NO ENCONTRADO **"

                    End If

                    ' The loop body runs at least once, so row 2 is processed even if it is empty.
                    ' Processing stops at the first row whose column A is empty, although the
                    ' lookup itself reads column I.
                    Fila += 1

                Loop While Not workbook.Worksheets(0).Cells("A" & Fila.ToString()).Value.ToString() = ""

                DXSplashScreen.Close()

                ' The loaded file is only read, never overwritten. Cancelling this dialog discards
                ' all the values filled in above.
                Dim Savefile As New SaveFileDialog()
                Savefile.FileName = "Situacion Recibos AXA.xlsx"
                Savefile.Filter = "Archivo xlsx|*.xlsx"
                Savefile.DefaultExt = ".xlsx"
                Dim rsave As Boolean? = Savefile.ShowDialog()
                If rsave Then
                    workbook.SaveDocument(Savefile.FileName, DocumentFormat.Xlsx)
                    Process.Start(Savefile.FileName)
                End If

            End If
            End Using
            End Using


        Catch ex As Exception
            ' Closes the splash screen if the failure happened during the row loop, then reports
            ' the error.
            FuncionesDinamicas.ErrorNoControladoAp("extablecesituacionexcelaxa", ex)
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

End Class
