Imports System.Xml.Serialization

' ISO 20022 pain.002.001.03 (customer payment status report): the SEPA direct-debit returns file the bank sends back,
' read by ucDevolucionSepa. Only the elements that screen reads; the serializer skips the rest.
Namespace Devoluciones

    ''' <summary>
    ''' The root must be Document in exactly this namespace; the serializer rejects a file whose
    ''' root is in any other namespace.
    ''' </summary>
    <XmlRoot("Document", [Namespace]:=Document.Ns, IsNullable:=False), XmlType([Namespace]:=Document.Ns)>
    Public Class Document
        Friend Const Ns As String = "urn:iso:std:iso:20022:tech:xsd:pain.002.001.03"
        Public Property CstmrPmtStsRpt As CustomerPaymentStatusReportV03
    End Class

    <XmlType([Namespace]:=Document.Ns)>
    Public Class CustomerPaymentStatusReportV03
        Public Property GrpHdr As GroupHeader36
        ''' <summary>
        ''' XmlElement on an array maps repeated sibling elements straight into it with no wrapper
        ''' element; when none are present the array stays Nothing.
        ''' </summary>
        <XmlElement("OrgnlPmtInfAndSts")> Public Property OrgnlPmtInfAndSts As OriginalPaymentInformation1()
    End Class

    <XmlType([Namespace]:=Document.Ns)>
    Public Class GroupHeader36
        Public Property CreDtTm As Date
    End Class

    <XmlType([Namespace]:=Document.Ns)>
    Public Class OriginalPaymentInformation1
        <XmlElement("TxInfAndSts")> Public Property TxInfAndSts As PaymentTransactionInformation25()
    End Class

    <XmlType([Namespace]:=Document.Ns)>
    Public Class PaymentTransactionInformation25
        Public Property OrgnlEndToEndId As String
        ''' <summary>
        ''' Being a value type, a missing TxSts leaves 0, which is _ACTC, not a rejection; text
        ''' matching no XmlEnum value makes deserialization throw.
        ''' </summary>
        Public Property TxSts As TransactionIndividualStatus3Code
        <XmlElement("StsRsnInf")> Public Property StsRsnInf As StatusReasonInformation8()
        Public Property OrgnlTxRef As OriginalTransactionReference13
    End Class

    <XmlType([Namespace]:=Document.Ns)>
    Public Enum TransactionIndividualStatus3Code
        <XmlEnum("ACTC")> _ACTC
        <XmlEnum("RJCT")> _RJCT
        <XmlEnum("PDNG")> _PDNG
        <XmlEnum("ACCP")> _ACCP
        <XmlEnum("ACSP")> _ACSP
        <XmlEnum("ACSC")> _ACSC
        <XmlEnum("ACWC")> _ACWC
    End Enum

    <XmlType([Namespace]:=Document.Ns)>
    Public Class StatusReasonInformation8
        Public Property Rsn As StatusReason6Choice
    End Class

    ' The reason as an ISO code (Cd), the form the banks send.
    <XmlType([Namespace]:=Document.Ns)>
    Public Class StatusReason6Choice
        ''' <summary>
        ''' A reason given in any form other than Cd leaves Item as Nothing.
        ''' </summary>
        <XmlElement("Cd")> Public Property Item As String
    End Class

    <XmlType([Namespace]:=Document.Ns)>
    Public Class OriginalTransactionReference13
        Public Property Amt As AmountType3Choice
        Public Property RmtInf As RemittanceInformation5
    End Class

    ' The instructed amount (InstdAmt), the one a direct debit carries.
    <XmlType([Namespace]:=Document.Ns)>
    Public Class AmountType3Choice
        <XmlElement("InstdAmt")> Public Property Item As ActiveOrHistoricCurrencyAndAmount
    End Class

    <XmlType([Namespace]:=Document.Ns)>
    Public Class ActiveOrHistoricCurrencyAndAmount
        ''' <summary>
        ''' The element text becomes the Decimal, for example &lt;InstdAmt
        ''' Ccy="EUR"&gt;45.10&lt;/InstdAmt&gt; gives 45.10; the Ccy attribute is not mapped, so the
        ''' currency is not read.
        ''' </summary>
        <XmlText> Public Property Value As Decimal
    End Class

    <XmlType([Namespace]:=Document.Ns)>
    Public Class RemittanceInformation5
        ''' <summary>
        ''' Each Ustrd line becomes one entry, in file order.
        ''' </summary>
        <XmlElement("Ustrd")> Public Property Ustrd As String()
    End Class

End Namespace
