Imports System.IO
Imports System.Xml.Linq
Imports Xunit

' The tsl5 stand-in's rules that jobs rest on: log-in hash, bank account and identity document checks, menu action
' tags, and the SEPA files the remittance and settlement screens write.
Public Class Tsl5Tests
    <Fact>
    Public Sub SHA1_DelInicioDeSesion_EsElHexEnMinusculasDelPrefijoYLaContraseña()
        ' Expected value from an independent SHA-1 (sha1sum of "GarsaNor.secreto").
        Assert.Equal("6a55a05fd7500e54561e6afe0eecdd35e9c4f80d", tsl5.crypt.SHA1("GarsaNor." + "secreto"))
        Assert.NotEqual(tsl5.crypt.SHA1("GarsaNor.secreto"), tsl5.crypt.SHA1("GarsaNor.Secreto"))
    End Sub

    <Fact>
    Public Sub IBAN_SeValidaPorModulo97YLongitudDelPais()
        Assert.True(tsl5.Bancos.Genericas.IBANCorrecto("ES91 2100 0418 4502 0005 1332"))
        Assert.False(tsl5.Bancos.Genericas.IBANCorrecto("ES9121000418450200051333"))
        Assert.False(tsl5.Bancos.Genericas.IBANCorrecto("ES912100041845020005133"))
        Assert.False(tsl5.Bancos.Genericas.IBANCorrecto(Nothing))
    End Sub

    <Fact>
    Public Sub CuentaNacional_DaSusDigitosDeControlYSuIBAN()
        Dim dc = tsl5.Bancos.Genericas.CalcularDigitoControlBancario("2100", "0418", "0200051332")
        Assert.Equal("45", dc)
        Assert.Equal("ES9121000418450200051332", tsl5.Bancos.Genericas.CalcularIBAN("ES", "2100", "0418", dc, "0200051332"))
    End Sub

    <Fact>
    Public Sub NIF_NIE_Y_CIF_SeValidanPorSuCaracterDeControl()
        Assert.True(tsl5.ValidarDocumentoIdentidad.CompruebaNif("12345678Z").EsCorrecto)
        Assert.False(tsl5.ValidarDocumentoIdentidad.CompruebaNif("12345678A").EsCorrecto)
        Assert.True(New tsl5.ValidarDocumentoIdentidad("X1234567L").EsCorrecto)
        Assert.True(New tsl5.ValidarDocumentoIdentidad("B12345674").EsCorrecto)
        Assert.False(New tsl5.ValidarDocumentoIdentidad("B12345675").EsCorrecto)
        Assert.Equal("12345678Z", tsl5.Utilidades.CalculoLetraCif("12.345.678"))
        Assert.True(tsl5.Extensiones.StringExtensions.EsCIFValido("B12345674"))
        Assert.False(tsl5.Extensiones.StringExtensions.EsCIFValido("12345678Z"))
    End Sub

    <Fact>
    Public Sub Ttagi_LeeLasEtiquetasDeLaAccionDeUnMenu()
        Dim accion = "<CLASE>FuncionesDinamicas</CLASE><SUB>AbrirAplicacion</SUB><PAR>ucPolizasSG</PAR><OPAR>listadoofertacaser201912</OPAR>"
        Assert.Equal("FuncionesDinamicas", tsl5.Utilidades.Ttagi(accion, "CLASE"))
        Assert.Equal("ucPolizasSG", tsl5.Utilidades.Ttagi(accion, "PAR"))
        Assert.Equal("listadoofertacaser201912", tsl5.Utilidades.Ttagi(accion, "OPAR"))
        Assert.Equal("", tsl5.Utilidades.Ttagi(accion, "ENS"))
    End Sub

    <Fact>
    Public Sub SEPA1914_EscribeUnAdeudoDirectoPain008LegibleConSusDatos()
        Dim df As New tsl5.Bancos.SEPA.DatosFichero With {
            .ReferenciaIdentificativa = "RS2024-03-01T10:00:00", .FechaSoporte = New Date(2024, 3, 1, 10, 0, 0), .FechaCargo = New Date(2024, 3, 5),
            .Presentador = New tsl5.Bancos.SEPA.DatosPresentador With {.Nombre = "SELTEFEN", .NIF = "A00000000", .Sufijo = "999"}}
        Dim da As New tsl5.Bancos.SEPA.DatosAcreedor With {.Nombre = "Aseguradora Ejemplo", .NIF = "B12345674", .Sufijo = "000", .CodigoPais = "ES", .FechaCobro = New Date(2024, 3, 5)}
        da.CuentaAbono.IBAN = "ES9121000418450200051332"
        For Each imp In {10.5D, 20.25D}
            Dim dr As New tsl5.Bancos.SEPA.DatosRecibo With {.CodigoReferencia = "R" & imp.ToString(Globalization.CultureInfo.InvariantCulture), .CodigoReferenciaMandato = "POL1 - 20091031",
                .FechaMandato = New Date(2009, 10, 31), .Importe = imp, .NombreDeudor = "García Pérez, Ana", .CodigoPaisDeudor = "ES",
                .TipoIdentificacionDeudor = "2", .IdentificacionDeudor = "12345678Z", .PropositoAdeudo = "MSVC", .Concepto = "REC:1 POL: 1",
                .TipoAdeudo = tsl5.Bancos.TiposAdeudosEnum.OOFF, .CategoriaProposito = tsl5.Bancos.CategoriaPropositoEnum.CBCT}
            dr.CuentaAdeudo.IBAN = "ES9121000418450200051332"
            da.DatosRecibo.Add(dr)
        Next
        df.Acreedores.Add(da)
        Dim fichero = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        Try
            tsl5.SEPA1914xml.Utilidades.GeneraFichero19_14xml(df, fichero, True)
            Dim ns As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"
            Dim doc = XDocument.Load(fichero)
            Assert.Equal(ns + "Document", doc.Root.Name)
            Dim grp = doc.Root.Element(ns + "CstmrDrctDbtInitn").Element(ns + "GrpHdr")
            Assert.Equal("2", grp.Element(ns + "NbOfTxs").Value)
            Assert.Equal("30.75", grp.Element(ns + "CtrlSum").Value)
            Dim pmt = doc.Descendants(ns + "PmtInf").Single()
            Assert.Equal("2024-03-05", pmt.Element(ns + "ReqdColltnDt").Value)
            Assert.Equal("OOFF", pmt.Descendants(ns + "SeqTp").Single().Value)
            Assert.Equal("ES11000B12345674", pmt.Element(ns + "CdtrSchmeId").Descendants(ns + "Id").Last().Value)
            Dim tx = pmt.Elements(ns + "DrctDbtTxInf").First()
            Assert.Equal("10.50", tx.Element(ns + "InstdAmt").Value)
            Assert.Equal("POL1 - 20091031", tx.Descendants(ns + "MndtId").Single().Value)
            Assert.Equal("Garcia Perez, Ana", tx.Element(ns + "Dbtr").Element(ns + "Nm").Value)
            Assert.Equal("ES9121000418450200051332", tx.Element(ns + "DbtrAcct").Descendants(ns + "IBAN").Single().Value)
        Finally
            File.Delete(fichero)
        End Try
    End Sub

    <Fact>
    Public Sub SEPA3414_EscribeUnaTransferenciaPain001ConUnaOperacionPorBeneficiario()
        Dim o As New tsl5.SEPA3414.Ordenante With {.NOMBRE = "SELTEFEN", .CIF = "A00000000", .IBAN = "ES9121000418450200051332", .PAIS = "ES",
            .DOMICILIO = "Calle Mayor 1", .CPO = "28001", .CIUDAD = "Madrid", .ENELMISMODIA = True}
        Dim bs As New List(Of tsl5.SEPA3414.Beneficiario) From {
            New tsl5.SEPA3414.Beneficiario With {.NOMBRE = "Agente Uno", .CIF = "12345678Z", .IBAN = "ES9121000418450200051332", .ImporteTransferencia = 100.1D, .IdentificacionPago = "PAGO-1"},
            New tsl5.SEPA3414.Beneficiario With {.NOMBRE = "Cia Dos", .CIF = "B12345674", .IBAN = "ES9121000418450200051332", .ImporteTransferencia = 50D, .IdentificacionPago = "PAGO-2"}}
        Dim fichero = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        Try
            tsl5.SEPA3414.Utilidades.GeneraXML(o, bs, fichero, New Date(2024, 3, 1), New Date(2024, 3, 1))
            Dim ns As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03"
            Dim doc = XDocument.Load(fichero)
            Assert.Equal("150.10", doc.Descendants(ns + "GrpHdr").Single().Element(ns + "CtrlSum").Value)
            Assert.Equal("2024-03-01", doc.Descendants(ns + "ReqdExctnDt").Single().Value)
            Assert.Equal("HIGH", doc.Descendants(ns + "InstrPrty").Single().Value)
            Dim txs = doc.Descendants(ns + "CdtTrfTxInf").ToList()
            Assert.Equal({"PAGO-1", "PAGO-2"}, txs.Select(Function(t) t.Descendants(ns + "EndToEndId").Single().Value))
            Assert.NotNull(txs(0).Element(ns + "Cdtr").Descendants(ns + "PrvtId").SingleOrDefault())
            Assert.NotNull(txs(1).Element(ns + "Cdtr").Descendants(ns + "OrgId").SingleOrDefault())
        Finally
            File.Delete(fichero)
        End Try
    End Sub
End Class
