' Stand-in for tsl5.SEPA3414: writes the SEPA credit-transfer file (AEB "cuaderno 34.14" in XML, ISO 20022
' pain.001.001.03) for agent and insurer settlements and refunds, from the payer and payee data the screens fill.
Imports System.Xml.Linq

Namespace tsl5.SEPA3414
    Public Class Ordenante
        Public Property NOMBRE As String
        Public Property CIF As String
        Public Property IBAN As String
        Public Property BIC As String
        Public Property DOMICILIO As String
        Public Property NUMERO As String
        Public Property CPO As String
        Public Property CIUDAD As String
        Public Property PAIS As String
        ' Urgent transfer, to be credited the same day (instruction priority HIGH instead of NORM).
        Public Property ENELMISMODIA As Boolean
    End Class

    Public Class Beneficiario
        Public Property NOMBRE As String
        Public Property CIF As String
        Public Property IBAN As String
        Public Property BIC As String
        Public Property ImporteTransferencia As Decimal
        Public Property IdentificacionPago As String
        Public Property Proposito As String
    End Class

    ' Imports tsl5.SEPA3414 gives GeneraXML unqualified (ucLiquidacionAAgentesAgrario); the qualified
    ' tsl5.SEPA3414.Utilidades.GeneraXML is the same routine, in a namespace so that "Utilidades" in that screen stays
    ' bdGestionSeltefen.Utilidades.
    Public Module TransferenciasSEPA
        ' One PmtInf from the payer, one CdtTrfTxInf per payee; the file is replaced when it exists.
        Public Sub GeneraXML(Ordenante As Ordenante, Beneficiarios As List(Of Beneficiario), Fichero As String, FechaSoporte As Date, FechaEjecucion As Date)
            If Beneficiarios Is Nothing OrElse Beneficiarios.Count = 0 Then Throw New InvalidOperationException("No hay transferencias que generar")
            Dim ns As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03"
            Dim creacion = If(FechaSoporte.TimeOfDay = TimeSpan.Zero, FechaSoporte.Date.Add(Now.TimeOfDay), FechaSoporte)
            Dim msgId = "TRF" & creacion.ToString("yyyyMMddHHmmssfff")
            Dim total = XmlSEPA.Importe(Beneficiarios.Sum(Function(b) Math.Round(b.ImporteTransferencia, 2, MidpointRounding.AwayFromZero)))
            Dim idOrdenante = XmlSEPA.Identificacion(ns, "1", XmlSEPA.Limpio(Ordenante.CIF), Nothing)
            Dim domicilio = String.Join(" ", {Ordenante.DOMICILIO, Ordenante.NUMERO}.Where(Function(x) Not String.IsNullOrWhiteSpace(x)))
            Dim poblacion = String.Join(" ", {Ordenante.CPO, Ordenante.CIUDAD}.Where(Function(x) Not String.IsNullOrWhiteSpace(x)))

            Dim doc = New XDocument(New XDeclaration("1.0", "UTF-8", Nothing),
                New XElement(ns + "Document", New XElement(ns + "CstmrCdtTrfInitn",
                    New XElement(ns + "GrpHdr",
                        New XElement(ns + "MsgId", msgId),
                        New XElement(ns + "CreDtTm", Bancos.SEPA.Utilidades.FechaHoraSEPA(creacion)),
                        New XElement(ns + "NbOfTxs", Beneficiarios.Count),
                        New XElement(ns + "CtrlSum", total),
                        New XElement(ns + "InitgPty", New XElement(ns + "Nm", XmlSEPA.Texto(Ordenante.NOMBRE, 70)), idOrdenante)),
                    New XElement(ns + "PmtInf",
                        New XElement(ns + "PmtInfId", msgId & "-001"),
                        New XElement(ns + "PmtMtd", "TRF"),
                        New XElement(ns + "NbOfTxs", Beneficiarios.Count),
                        New XElement(ns + "CtrlSum", total),
                        New XElement(ns + "PmtTpInf",
                            New XElement(ns + "InstrPrty", If(Ordenante.ENELMISMODIA, "HIGH", "NORM")),
                            New XElement(ns + "SvcLvl", New XElement(ns + "Cd", "SEPA"))),
                        New XElement(ns + "ReqdExctnDt", XmlSEPA.Fecha(FechaEjecucion)),
                        New XElement(ns + "Dbtr", New XElement(ns + "Nm", XmlSEPA.Texto(Ordenante.NOMBRE, 70)),
                            XmlSEPA.Direccion(ns, Ordenante.PAIS, domicilio, poblacion), New XElement(idOrdenante)),
                        XmlSEPA.Cuenta(ns, "DbtrAcct", Ordenante.IBAN),
                        XmlSEPA.Entidad(ns, "DbtrAgt", Ordenante.BIC),
                        New XElement(ns + "ChrgBr", "SLEV"),
                        Beneficiarios.Select(Function(b) Transferencia(ns, b))))))
            XmlSEPA.Guarda(doc, Fichero, True)
        End Sub

        Private Function Transferencia(ns As XNamespace, b As Beneficiario) As XElement
            Dim referencia = XmlSEPA.Texto(b.IdentificacionPago, 35)
            Return New XElement(ns + "CdtTrfTxInf",
                New XElement(ns + "PmtId", New XElement(ns + "EndToEndId", If(referencia = "", "NOTPROVIDED", referencia))),
                New XElement(ns + "Amt", New XElement(ns + "InstdAmt", New XAttribute("Ccy", "EUR"), XmlSEPA.Importe(b.ImporteTransferencia))),
                If(XmlSEPA.Limpio(b.BIC) = "", Nothing, XmlSEPA.Entidad(ns, "CdtrAgt", b.BIC)),
                New XElement(ns + "Cdtr", New XElement(ns + "Nm", XmlSEPA.Texto(b.NOMBRE, 70)),
                    If(String.IsNullOrWhiteSpace(b.CIF), Nothing, XmlSEPA.Identificacion(ns, XmlSEPA.TipoPorDocumento(b.CIF), XmlSEPA.Limpio(b.CIF), Nothing))),
                XmlSEPA.Cuenta(ns, "CdtrAcct", b.IBAN),
                If(String.IsNullOrWhiteSpace(b.Proposito), Nothing, New XElement(ns + "Purp", New XElement(ns + "Cd", b.Proposito.Trim()))),
                If(referencia = "", Nothing, New XElement(ns + "RmtInf", New XElement(ns + "Ustrd", referencia))))
        End Function
    End Module
End Namespace

Namespace tsl5.SEPA3414.Utilidades
    Public Module FuncionesSEPA3414
        Public Sub GeneraXML(Ordenante As Ordenante, Beneficiarios As List(Of Beneficiario), Fichero As String, FechaSoporte As Date, FechaEjecucion As Date)
            TransferenciasSEPA.GeneraXML(Ordenante, Beneficiarios, Fichero, FechaSoporte, FechaEjecucion)
        End Sub
    End Module
End Namespace
