' Stand-in for tsl5.SEPA1914xml: writes the SEPA core direct-debit file (AEB "cuaderno 19.14" in XML, ISO 20022
' pain.008.001.02) from the tsl5.Bancos.SEPA data the remittance screen fills.
Imports System.Xml.Linq
Imports tsl5.Bancos
Imports tsl5.Bancos.SEPA

Namespace tsl5.SEPA1914xml.Utilidades
    Public Module FuncionesSEPA1914xml
        ' One PmtInf per creditor and sequence type/category purpose, one DrctDbtTxInf per receipt.
        Public Sub GeneraFichero19_14xml(Datos As DatosFichero, Fichero As String, Sobrescribir As Boolean)
            Dim ns As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"
            Dim recibos = Datos.Acreedores.SelectMany(Function(a) a.DatosRecibo).ToList()
            If recibos.Count = 0 Then Throw New InvalidOperationException("No hay recibos que remesar")
            Dim p = If(Datos.Presentador, New DatosPresentador())
            Dim msgId = XmlSEPA.Texto(Datos.ReferenciaIdentificativa, 35)
            Dim creacion = If(Datos.FechaSoporte = Date.MinValue, Now, Datos.FechaSoporte)

            Dim grpHdr = New XElement(ns + "GrpHdr",
                New XElement(ns + "MsgId", msgId),
                New XElement(ns + "CreDtTm", SEPA.Utilidades.FechaHoraSEPA(creacion)),
                New XElement(ns + "NbOfTxs", recibos.Count),
                New XElement(ns + "CtrlSum", XmlSEPA.Importe(recibos.Sum(Function(r) Math.Round(r.Importe, 2, MidpointRounding.AwayFromZero)))),
                New XElement(ns + "InitgPty",
                    New XElement(ns + "Nm", XmlSEPA.Texto(p.Nombre, 70)),
                    XmlSEPA.Identificacion(ns, "1", XmlSEPA.IdentificadorAcreedor(p.NIF, p.Sufijo), Nothing)))

            Dim bloques As New List(Of XElement)
            Dim n = 0
            For Each a In Datos.Acreedores
                Dim cobro = If(a.FechaCobro = Date.MinValue, Datos.FechaCargo, a.FechaCobro)
                For Each g In a.DatosRecibo.GroupBy(Function(r) New With {Key r.TipoAdeudo, Key r.CategoriaProposito})
                    n += 1
                    Dim tipo = New XElement(ns + "PmtTpInf",
                        New XElement(ns + "SvcLvl", New XElement(ns + "Cd", "SEPA")),
                        New XElement(ns + "LclInstrm", New XElement(ns + "Cd", "CORE")),
                        New XElement(ns + "SeqTp", g.Key.TipoAdeudo.ToString()),
                        If(g.Key.CategoriaProposito.HasValue, New XElement(ns + "CtgyPurp", New XElement(ns + "Cd", g.Key.CategoriaProposito.Value.ToString())), Nothing))
                    bloques.Add(New XElement(ns + "PmtInf",
                        New XElement(ns + "PmtInfId", XmlSEPA.Texto(msgId, 31) & "-" & n.ToString("000")),
                        New XElement(ns + "PmtMtd", "DD"),
                        New XElement(ns + "NbOfTxs", g.Count()),
                        New XElement(ns + "CtrlSum", XmlSEPA.Importe(g.Sum(Function(r) Math.Round(r.Importe, 2, MidpointRounding.AwayFromZero)))),
                        tipo,
                        New XElement(ns + "ReqdColltnDt", XmlSEPA.Fecha(cobro)),
                        New XElement(ns + "Cdtr", New XElement(ns + "Nm", XmlSEPA.Texto(a.Nombre, 70)),
                            XmlSEPA.Direccion(ns, a.CodigoPais, a.Direccion, String.Join(" ", {a.CodigoPostal, a.Municipio, If(String.IsNullOrWhiteSpace(a.Provincia) OrElse a.Provincia = a.Municipio, "", "(" & a.Provincia & ")")}.Where(Function(x) Not String.IsNullOrWhiteSpace(x))))),
                        XmlSEPA.Cuenta(ns, "CdtrAcct", a.CuentaAbono.IBAN),
                        XmlSEPA.Entidad(ns, "CdtrAgt", a.CuentaAbono.BIC),
                        New XElement(ns + "ChrgBr", "SLEV"),
                        New XElement(ns + "CdtrSchmeId", New XElement(ns + "Id", New XElement(ns + "PrvtId", New XElement(ns + "Othr",
                            New XElement(ns + "Id", XmlSEPA.IdentificadorAcreedor(a.NIF, a.Sufijo, a.CodigoPais)),
                            New XElement(ns + "SchmeNm", New XElement(ns + "Prtry", "SEPA")))))),
                        g.Select(Function(r) Operacion(ns, r))))
                Next
            Next

            Dim doc = New XDocument(New XDeclaration("1.0", "UTF-8", Nothing),
                New XElement(ns + "Document", New XElement(ns + "CstmrDrctDbtInitn", grpHdr, bloques)))
            XmlSEPA.Guarda(doc, Fichero, Sobrescribir)
        End Sub

        Private Function Operacion(ns As XNamespace, r As DatosRecibo) As XElement
            Dim ultimoAcreedor = If(String.IsNullOrWhiteSpace(r.NombreUltimoAcreedor), Nothing, New XElement(ns + "UltmtCdtr",
                New XElement(ns + "Nm", XmlSEPA.Texto(r.NombreUltimoAcreedor, 70)),
                If(String.IsNullOrWhiteSpace(r.IdentificacionUltimoAcreedor), Nothing,
                   XmlSEPA.Identificacion(ns, r.TipoIdentificacionUltimoAcreedor, r.IdentificacionUltimoAcreedor, r.IdentificacionUltimoAcreedorEmisorCodigo))))
            Dim titular = If(String.IsNullOrWhiteSpace(r.NombreTitularDomiciliacion), Nothing, New XElement(ns + "UltmtDbtr",
                New XElement(ns + "Nm", XmlSEPA.Texto(r.NombreTitularDomiciliacion, 70)),
                If(String.IsNullOrWhiteSpace(r.IdentificacionTitularDomiciliacion), Nothing,
                   XmlSEPA.Identificacion(ns, r.TITitularDomiciliacion, r.IdentificacionTitularDomiciliacion, r.IdentificacionTitularDomiciliacionEmisorCodigo))))
            Dim referencia = XmlSEPA.Texto(r.CodigoReferencia, 35)
            Return New XElement(ns + "DrctDbtTxInf",
                New XElement(ns + "PmtId", New XElement(ns + "EndToEndId", If(referencia = "", "NOTPROVIDED", referencia))),
                New XElement(ns + "InstdAmt", New XAttribute("Ccy", "EUR"), XmlSEPA.Importe(r.Importe)),
                New XElement(ns + "DrctDbtTx", New XElement(ns + "MndtRltdInf",
                    New XElement(ns + "MndtId", XmlSEPA.Texto(r.CodigoReferenciaMandato, 35)),
                    New XElement(ns + "DtOfSgntr", XmlSEPA.Fecha(r.FechaMandato)))),
                ultimoAcreedor,
                XmlSEPA.Entidad(ns, "DbtrAgt", r.CuentaAdeudo.BIC),
                New XElement(ns + "Dbtr", New XElement(ns + "Nm", XmlSEPA.Texto(r.NombreDeudor, 70)),
                    XmlSEPA.Direccion(ns, r.CodigoPaisDeudor, r.DireccionDeudor1, r.DireccionDeudor2, r.DireccionDeudor3),
                    If(String.IsNullOrWhiteSpace(r.IdentificacionDeudor), Nothing,
                       XmlSEPA.Identificacion(ns, r.TipoIdentificacionDeudor, r.IdentificacionDeudor, r.IdentificacionDeudorEmisorCodigo))),
                XmlSEPA.Cuenta(ns, "DbtrAcct", r.CuentaAdeudo.IBAN),
                titular,
                If(String.IsNullOrWhiteSpace(r.PropositoAdeudo), Nothing, New XElement(ns + "Purp", New XElement(ns + "Cd", r.PropositoAdeudo.Trim()))),
                New XElement(ns + "RmtInf", New XElement(ns + "Ustrd", XmlSEPA.Texto(r.Concepto, 140))))
        End Function
    End Module
End Namespace
