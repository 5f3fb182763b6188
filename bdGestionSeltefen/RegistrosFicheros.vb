Imports System.Globalization
Imports System.Reflection

' Stands in for the insurers' record layouts that the maker's ProcesosEIAC libraries read (the EIAC policy and receipt
' records, per insurer) and for CASER's agrarian policy and commission files: no file of this program gives them. The
' layout read here is the plainest one: a text file (UTF-8), one record per line, fields separated by ";" in the fixed
' order below; blank lines are skipped, trailing empty fields may be left out. Dates are dd/MM/yyyy, amounts use "." for
' decimals, flags are S/N. A field that does not read is a malformed record (FormatException naming the field).
'   EIAC policies (ficheroscompanias Tipo 1), into PolizaEIAC_Seltefen: CamposPolizaEIAC.
'   EIAC receipts (Tipo 2 and 12), into ReciboAIncorporar (Recibo.* into its recibos): CamposReciboEIAC.
'   CASER agrarian policies, into polizasagrario: CamposPolizaCaser.
'   CASER agrarian commissions, into historicocomisiones: CamposComisionCaser.
Public Module RegistrosFicheros
    Public ReadOnly CamposPolizaEIAC As String() = {"NumeroPoliza", "NumeroSuplemento", "CodigoRamo", "FormaPago", "FechaEfecto", "FechavtoProx", "FechaBaja",
        "TomadorNif", "TomadorNombre", "TomadorApellidos", "DomicilioRisgo", "Agente", "FaseP", "Impagado", "NumeroRecibos", "PrimaNetaAnual", "PrimaTotalAnual",
        "PrimaNCConsorcio", "PrimaNCFNF", "PrimaNCGastosFra", "PrimaNCCesionAcomp", "matriculaAMPLIADA", "MatriculaAnterior", "MatriculaVehiculoRemolcado",
        "MarcaVehiculo", "ModeloVehiculo", "TipoVehiculo", "TipoRemolque", "UtilizacionVehiculo", "Cilindrada", "CVFiscales", "PotenciaTara",
        "FechaMatriculacion", "FechaVencimientoITV"}
    ' Código_Recibo is the insurer's receipt number; Tipo a TRC code (E, ES, EX, C) or its description; Recibo.FechaBaja
    ' says the insurer cancelled it.
    Public ReadOnly CamposReciboEIAC As String() = {"Código_Recibo", "Número_Póliza", "Tipo", "Fecha_Efecto", "Fecha_Vencimiento", "Total_Recibo",
        "Recibo.PrimaNeta", "Recibo.Consorcio", "Recibo.Impuesto", "Recibo.TotalComision", "Recibo.FechaBaja", "PagadoEnCia", "IBAN", "Tomador", "Matrícula",
        "Ramo", "Agente", "Subagente", "Bienes_Asegurados"}
    ' Compania, Agente, Subagente and PlanLinea are codes (companias.Codigo, agentes.Codigo, subagentes.Codigo, planeslineas.planLinea);
    ' the policyholder is found by CIFTomador, or added with NombreTomador.
    Public ReadOnly CamposPolizaCaser As String() = {"poliza", "Compania", "fechaPoliza", "anoContable", "Fraccio", "Agente", "Subagente", "CIFTomador",
        "NombreTomador", "PlanLinea", "primaComercialNeta", "previstasComisionAgente", "previstasComisionSeltefen", "previstasIncentivoAgente",
        "previstasIncentivoSeltefen", "previstasNIFNuevo", "previstasTomadorPropio", "totalPrevistas"}
    Public ReadOnly CamposComisionCaser As String() = {"poliza", "Ano", "Mes", "dia", "primaBaseDeCalculo", "comisionAgente", "comisionSeltefen",
        "incentivoAgente", "incentivoSeltefen", "comisionesNIFNuevo", "comisionesTomadorPropio", "totalComisiones", "TotalComisionAgente", "ReferenciaHP"}

    Public Function Lineas(contenido As String) As List(Of String)
        Return If(contenido, "").Split({vbCrLf, vbLf}, StringSplitOptions.None).Where(Function(x) x.Trim().Length > 0).ToList()
    End Function

    ' The record's fields by name (those the line leaves out are empty).
    Public Function Campos(linea As String, nombres As String()) As Dictionary(Of String, String)
        Dim v = linea.Split(";"c)
        If v.Length > nombres.Length Then Throw New FormatException($"tiene {v.Length} campos y el registro tiene {nombres.Length}")
        Dim d As New Dictionary(Of String, String)
        For i = 0 To nombres.Length - 1
            d(nombres(i)) = If(i < v.Length, v(i).Trim(), "")
        Next
        Return d
    End Function

    ' Sets the object's properties named by the layout (a "Recibo." name goes to the object's Recibo) from the line;
    ' names the object has not are left to the caller, which reads them from the returned fields.
    Public Function Asigna(obj As Object, linea As String, nombres As String()) As Dictionary(Of String, String)
        Dim d = Campos(linea, nombres)
        For Each c In d
            Dim destino = obj, nombre = c.Key
            If nombre.Contains(".") Then
                destino = obj.GetType().GetProperty(nombre.Split("."c)(0)).GetValue(obj)
                nombre = nombre.Split("."c)(1)
            End If
            Dim p = destino.GetType().GetProperty(nombre)
            If p IsNot Nothing Then p.SetValue(destino, Valor(c.Key, c.Value, p.PropertyType))
        Next
        Return d
    End Function

    Private Function Valor(nombre As String, texto As String, tipo As Type) As Object
        Dim t = If(Nullable.GetUnderlyingType(tipo), tipo)
        If t Is GetType(String) Then Return If(texto = "", Nothing, texto)
        If texto = "" Then
            If Nullable.GetUnderlyingType(tipo) IsNot Nothing Then Return Nothing
            If t Is GetType(Date) Then Throw New FormatException($"falta {nombre}")
            Return Activator.CreateInstance(t)
        End If
        Dim d As Date, n As Decimal
        If t Is GetType(Date) Then
            If Date.TryParseExact(texto, "dd/MM/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
        ElseIf t Is GetType(Boolean) Then
            If texto = "S" OrElse texto = "N" Then Return texto = "S"
        ElseIf Decimal.TryParse(texto, NumberStyles.Float, CultureInfo.InvariantCulture, n) Then
            Return Convert.ChangeType(n, t, CultureInfo.InvariantCulture)
        End If
        Throw New FormatException($"{nombre} '{texto}' no es válido")
    End Function
End Module
