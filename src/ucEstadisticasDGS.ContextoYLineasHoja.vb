' Sets up the screen's context (default year, one action, database context, permissions) and
' writes statistic rows into a DevExpress spreadsheet worksheet. Each GeneraLinea method takes a
' worksheet and a 1-based row number and writes values into fixed column letters on that row. For
' every money or percentage cell it sets the number format first and then the value. The rows are
' filled from DatosEstRamoDGS results, computed by ObtieneDatosEstDGSAgrarios or
' ObtieneDatosEstRamosDGS from the lists and totals passed in, or from a DatosEstDGS the caller
' has already filled. ObtienePermisos and GeneraLineaDeRamos read the shared bd field, which
' ObtieneBD assigns.
Imports bdGestionSeltefen
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Spreadsheet
Imports tsWPF
Imports tsWPF.Comun
Imports System.Data.Objects.SqlClient

Partial Public Class ucEstadisticasDGS
    Inherits tsUserControl

    ''' <summary>
    ''' Prepares the screen: the year editor is set to the current year, and the container's action
    ''' selector is bound to a list holding a single action, id 1 "GENERAR EXCEL", which is also
    ''' preselected. None of the three optional parameters is read in the body.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion

        ' Date.Now is the local clock, so the default year is the local calendar year at the
        ' moment the screen is prepared.
        teAño.EditValue = Date.Now.Year

        ' The list has exactly one element, so the First() call below always finds an item.
        Dim l As New List(Of Accion)
        l.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR EXCEL"})
        ContenedorAplicacion.cbAcciones.ItemsSource = l
        ' Selects by idAccion rather than by item, so the selector's value path must be the id
        ' field for the preselection to show.
        ContenedorAplicacion.beAcciones.EditValue = l.First().idAccion


    End Function
    ''' <summary>
    ''' Builds a new entity context on every call and stores it in bd before returning it, replacing
    ''' any previous context; later queries in this class run against whichever context was stored
    ''' last.
    ''' </summary>
    Public Overrides Function ObtieneBD() As Object
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function
    ''' <summary>
    ''' Loads the user's permissions for the "AP.SEG-GENERALES" key through the context in bd. The
    ''' Eliminar and Nuevos flags are then forced off whatever the lookup returned.
    ''' </summary>
    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        'Busco Permisos
        Dim p = Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", Utilidades.dsc.idUsuario)
        p.Eliminar = False ' Por que la accion de Eliminar se controla desde la Barra
        p.Nuevos = False ' Por que la accion de Nuevo la controla el Usuario
        Return p
    End Function
    Private Sub GeneraLineaDERamosAgrario(ws As Worksheet, Linea As Integer, lp As List(Of polizasagrario), PrimaTotalPF As Double, PrimaTotalPJ As Double, PrimaTotalNuevaProduccionPF As Double, PrimaTotalNuevaProduccionPJ As Double)
        Dim RamosAgrarioDgs As DatosEstRamoDGS = ObtieneDatosEstDGSAgrarios(lp, PrimaTotalPF, PrimaTotalPJ, PrimaTotalNuevaProduccionPF, PrimaTotalNuevaProduccionPJ)
        ' The format shows two decimals with thousands grouping, followed by a literal € sign.
        ws.Cells("C" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("C" + Linea.ToString).Value = RamosAgrarioDgs.PrimasDevengadasPF
        ws.Cells("D" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("D" + Linea.ToString).Value = RamosAgrarioDgs.PrimasDevengadasPJ
        ' In this format the % is quoted, so it is literal text and the value is not multiplied by
        ' 100. A stored 12.5 shows as "12.50 %", so PorcentajePrimasTotal must already be on a 0
        ' to 100 scale.
        ws.Cells("E" + Linea.ToString).NumberFormat = "#,##0.00 ""%"""
        ws.Cells("E" + Linea.ToString).Value = RamosAgrarioDgs.PorcentajePrimasTotal
        ws.Cells("F" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("F" + Linea.ToString).Value = RamosAgrarioDgs.ComisionesDevengadasPF
        ws.Cells("G" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("G" + Linea.ToString).Value = RamosAgrarioDgs.ComisionesDevengadasPJ
        ws.Cells("H" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("H" + Linea.ToString).Value = RamosAgrarioDgs.HonorariosProfesionalesTotal
        ws.Cells("I" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("I" + Linea.ToString).Value = RamosAgrarioDgs.PrimasDevengadasNuevaProduccionPF
        ws.Cells("J" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("J" + Linea.ToString).Value = RamosAgrarioDgs.PrimasDevengadasNuevaProduccionPJ
        ' Same literal-% format as column E, so PorcentajePrimasNuevaProduccion is shown exactly
        ' as stored.
        ws.Cells("K" + Linea.ToString).NumberFormat = "#,##0.00 ""%"""
        ws.Cells("K" + Linea.ToString).Value = RamosAgrarioDgs.PorcentajePrimasNuevaProduccion
        ws.Cells("L" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("L" + Linea.ToString).Value = RamosAgrarioDgs.ComisionesDevengadasNuevaProduccionPF
        ws.Cells("M" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("M" + Linea.ToString).Value = RamosAgrarioDgs.ComisionesDevengadasNuevaProduccionPJ
        ws.Cells("N" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("N" + Linea.ToString).Value = RamosAgrarioDgs.HonorariosProfesionalesNuevaProduccion
    End Sub
    ''' <summary>
    ''' Writes one line-of-business row with the same C to N layout as GeneraLineaDERamosAgrario.
    ''' Before computing, it restricts the receipts to the ramos of one DGS family. OrdenFamiliaDGS
    ''' = 0 means no lookup is done, and an empty id list is passed to ObtieneDatosEstRamosDGS.
    ''' </summary>
    Private Sub GeneraLineaDeRamos(ws As Worksheet, Linea As Integer, lr As List(Of vf_recibosextendidos), OrdenFamiliaDGS As Integer, PrimaTotalPF As Double, PrimaTotalPJ As Double, PrimaTotalNuevaProduccionPF As Double, PrimaTotalNuevaProduccionPJ As Double)

        'primero obtengo los ramos
        Dim lrms As New List(Of Integer)
        ' Separates "no family requested" (0, row still written) from "family requested but no
        ' ramo matched" (row skipped).
        Dim ContinuarRamo As Boolean = True


        If Not OrdenFamiliaDGS = 0 Then
            ' The Integer is converted to a nullable Double so the comparison matches the type of
            ' ValorNumerico1 inside the entity query. For example, OrdenFamiliaDGS = 3 selects the
            ' ramos whose linked enumeration has ValorNumerico1 = 3.0; ramos whose value is null
            ' never match.
            lrms = (From x In bd.ramos Where x.enumeraciones1.ValorNumerico1 = CType(CDbl(OrdenFamiliaDGS), Nullable(Of Double)) Select x.idRamo).ToList()
            ' With a nonzero family and no matching ramos, nothing is written, so the row keeps
            ' whatever the cells already held.
            If lrms.Count = 0 Then
                ContinuarRamo = False
            End If
        End If

        If ContinuarRamo Then
            ' The cell layout below mirrors GeneraLineaDERamosAgrario column for column; a change
            ' to one should be made to both so the rows stay aligned.
            Dim RamosDgs As DatosEstRamoDGS = ObtieneDatosEstRamosDGS(lr, lrms, PrimaTotalPF, PrimaTotalPJ, PrimaTotalNuevaProduccionPF, PrimaTotalNuevaProduccionPJ)
            ws.Cells("C" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
            ws.Cells("C" + Linea.ToString).Value = RamosDgs.PrimasDevengadasPF
            ws.Cells("D" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
            ws.Cells("D" + Linea.ToString).Value = RamosDgs.PrimasDevengadasPJ
            ws.Cells("E" + Linea.ToString).NumberFormat = "#,##0.00 ""%"""
            ws.Cells("E" + Linea.ToString).Value = RamosDgs.PorcentajePrimasTotal
            ws.Cells("F" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
            ws.Cells("F" + Linea.ToString).Value = RamosDgs.ComisionesDevengadasPF
            ws.Cells("G" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
            ws.Cells("G" + Linea.ToString).Value = RamosDgs.ComisionesDevengadasPJ
            ws.Cells("H" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
            ws.Cells("H" + Linea.ToString).Value = RamosDgs.HonorariosProfesionalesTotal
            ws.Cells("I" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
            ws.Cells("I" + Linea.ToString).Value = RamosDgs.PrimasDevengadasNuevaProduccionPF
            ws.Cells("J" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
            ws.Cells("J" + Linea.ToString).Value = RamosDgs.PrimasDevengadasNuevaProduccionPJ
            ws.Cells("K" + Linea.ToString).NumberFormat = "#,##0.00 ""%"""
            ws.Cells("K" + Linea.ToString).Value = RamosDgs.PorcentajePrimasNuevaProduccion
            ws.Cells("L" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
            ws.Cells("L" + Linea.ToString).Value = RamosDgs.ComisionesDevengadasNuevaProduccionPF
            ws.Cells("M" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
            ws.Cells("M" + Linea.ToString).Value = RamosDgs.ComisionesDevengadasNuevaProduccionPJ
            ws.Cells("N" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
            ws.Cells("N" + Linea.ToString).Value = RamosDgs.HonorariosProfesionalesNuevaProduccion
        End If
    End Sub
    ''' <summary>
    ''' Writes one company row for the overall figures. A holds the company name and C its DGS code;
    ''' column B is skipped. D and E hold PF and PJ policy counts, and F to U hold eight PF/PJ pairs
    ''' of euro amounts: premiums, own network, external collaborators, other brokers, with
    ''' immediate cover, without immediate cover, company commissions and agent commissions.
    ''' </summary>
    Private Sub GeneraLineaDECia(ws As Worksheet, Linea As Integer, dscia As DatosEstDGS)
        ws.Cells("A" + Linea.ToString).Value = dscia.Compañia
        ws.Cells("C" + Linea.ToString).Value = dscia.CodigoDGS
        ' The policy counts get no number format, so they display with whatever format the cell
        ' already has.
        ws.Cells("D" + Linea.ToString).Value = dscia.NumeroPolizasPF
        ws.Cells("E" + Linea.ToString).Value = dscia.NumeroPolizasPJ
        ws.Cells("F" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("F" + Linea.ToString).Value = dscia.PrimasDevengadasPF
        ws.Cells("G" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("G" + Linea.ToString).Value = dscia.PrimasDevengadasPJ
        ws.Cells("H" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("H" + Linea.ToString).Value = dscia.RedPropiaPF
        ws.Cells("I" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("I" + Linea.ToString).Value = dscia.RedPropiaPJ
        ws.Cells("J" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("J" + Linea.ToString).Value = dscia.ColaboradoresExternosPF
        ws.Cells("K" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("K" + Linea.ToString).Value = dscia.ColaboradoresExternosPJ
        ws.Cells("L" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("L" + Linea.ToString).Value = dscia.OtrosCorredoresPF
        ws.Cells("M" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("M" + Linea.ToString).Value = dscia.OtrosCorredoresPJ
        ws.Cells("N" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("N" + Linea.ToString).Value = dscia.CoberturaInmediataPF
        ws.Cells("O" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("O" + Linea.ToString).Value = dscia.CoberturaInmediataPJ
        ws.Cells("P" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("P" + Linea.ToString).Value = dscia.SinCoberturaInmediataPF
        ws.Cells("Q" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("Q" + Linea.ToString).Value = dscia.SinCoberturaInmediataPJ
        ws.Cells("R" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("R" + Linea.ToString).Value = dscia.ComisionesCompañiaPF
        ws.Cells("S" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("S" + Linea.ToString).Value = dscia.ComisionesCompañiaPJ
        ws.Cells("T" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("T" + Linea.ToString).Value = dscia.ComisionesAgentePF
        ws.Cells("U" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("U" + Linea.ToString).Value = dscia.ComisionesAgentePJ
    End Sub
    ''' <summary>
    ''' New-production counterpart of GeneraLineaDECia. It uses the same columns in the same order
    ''' but reads the NP or NuevaProduccion fields of DatosEstDGS, so any column change has to be
    ''' repeated in both methods to keep the two sheets aligned.
    ''' </summary>
    Private Sub GeneraLineaDECiaNP(ws As Worksheet, Linea As Integer, dscia As DatosEstDGS)
        ws.Cells("A" + Linea.ToString).Value = dscia.Compañia
        ws.Cells("C" + Linea.ToString).Value = dscia.CodigoDGS
        ws.Cells("D" + Linea.ToString).Value = dscia.NumeroPolizasNPPF
        ws.Cells("E" + Linea.ToString).Value = dscia.NumeroPolizasNPPJ
        ws.Cells("F" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("F" + Linea.ToString).Value = dscia.PrimasDevengadasNuevaProduccionPF
        ws.Cells("G" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("G" + Linea.ToString).Value = dscia.PrimasDevengadasNuevaProduccionPJ
        ws.Cells("H" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("H" + Linea.ToString).Value = dscia.RedPropiaNuevaProduccionPF
        ws.Cells("I" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("I" + Linea.ToString).Value = dscia.RedPropiaNuevaProduccionPJ
        ws.Cells("J" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("J" + Linea.ToString).Value = dscia.ColaboradoresExternosNuevaProduccionPF
        ws.Cells("K" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("K" + Linea.ToString).Value = dscia.ColaboradoresExternosNuevaProduccionPJ
        ws.Cells("L" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("L" + Linea.ToString).Value = dscia.OtrosCorredoresNuevaProduccionPF
        ws.Cells("M" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("M" + Linea.ToString).Value = dscia.OtrosCorredoresNuevaProduccionPJ
        ws.Cells("N" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("N" + Linea.ToString).Value = dscia.CoberturaInmediataNuevaProduccionPF
        ws.Cells("O" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("O" + Linea.ToString).Value = dscia.CoberturaInmediataNuevaProduccionPJ
        ws.Cells("P" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("P" + Linea.ToString).Value = dscia.SinCoberturaInmediataNuevaProduccionPF
        ws.Cells("Q" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("Q" + Linea.ToString).Value = dscia.SinCoberturaInmediataNuevaProduccionPJ
        ws.Cells("R" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("R" + Linea.ToString).Value = dscia.ComisionesCompañiaNPPF
        ws.Cells("S" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("S" + Linea.ToString).Value = dscia.ComisionesCompañiaNPPJ
        ws.Cells("T" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("T" + Linea.ToString).Value = dscia.ComisionesAgenteNPPF
        ws.Cells("U" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("U" + Linea.ToString).Value = dscia.ComisionesAgenteNPPJ
    End Sub
    ''' <summary>
    ''' Writes one autonomous-community row. A holds the community, B is left empty, and C holds a
    ''' single policy count with no PF/PJ split. D to M hold five PF/PJ pairs in euros: total
    ''' premiums, life premiums, non-life premiums, with immediate cover and without immediate
    ''' cover.
    ''' </summary>
    Private Sub GeneraLineaDECA(ws As Worksheet, Linea As Integer, dsca As DatosEstDGS)
        ws.Cells("A" + Linea.ToString).Value = dsca.ComunidadAutonoma
        ' This is the combined NumeroPolizas field rather than the PF/PJ counts used in the
        ' company rows, and like those counts it gets no number format.
        ws.Cells("C" + Linea.ToString).Value = dsca.NumeroPolizas
        ws.Cells("D" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("D" + Linea.ToString).Value = dsca.PrimasDevengadasPF
        ws.Cells("E" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("E" + Linea.ToString).Value = dsca.PrimasDevengadasPJ
        ws.Cells("F" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("F" + Linea.ToString).Value = dsca.PrimasVidaPF
        ws.Cells("G" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("G" + Linea.ToString).Value = dsca.PrimasVidaPJ
        ws.Cells("H" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("H" + Linea.ToString).Value = dsca.PrimasNoVidaPF
        ws.Cells("I" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("I" + Linea.ToString).Value = dsca.PrimasNoVidaPJ
        ws.Cells("J" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("J" + Linea.ToString).Value = dsca.CoberturaInmediataPF
        ws.Cells("K" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("K" + Linea.ToString).Value = dsca.CoberturaInmediataPJ
        ws.Cells("L" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("L" + Linea.ToString).Value = dsca.SinCoberturaInmediataPF
        ws.Cells("M" + Linea.ToString).NumberFormat = "#,##0.00 ""€"""
        ws.Cells("M" + Linea.ToString).Value = dsca.SinCoberturaInmediataPJ
    End Sub


End Class
