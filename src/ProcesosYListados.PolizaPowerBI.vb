' Declares a plain data row, nested in ProcesosYListados, whose public auto-properties carry
' policy, holder, agent, date, payment and document-count values. It has no logic of its own, so
' every value comes from whichever code creates and fills an instance.
Imports System.Data.Entity
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.Xpo
Imports DevExpress.Xpf.Core
Imports ProcesosEIAC_V6.ProcesosTramitesAlternativos
Imports DevExpress.XtraRichEdit.Layout
Imports DevExpress.XtraPrinting.Native.ExportOptionsPropertiesNames
Imports tsIAP_Core.ZurichDocumentos.SubidaMasivaDocumentos
Imports tsWPF.Email.Outlook
Imports DevExpress.Pdf.Native
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.CodeView
Imports bd = bdGestionSeltefen
Imports System.Windows.Threading
Imports DevExpress.CodeParser
Imports DevExpress.XtraExport.Implementation
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraPrinting.Native.WebClientUIControl
Imports DevExpress.DirectX.Common.Direct2D
Imports DevExpress.CodeParser.VisualBasic
Imports System.Data.Entity.Infrastructure
Imports tsWPF.libFuncionesXML
Imports tsWPF.Parametros
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.Mvvm.Native
Imports DevExpress.Drawing.Internal.Fonts.Interop
Imports ProcesosEIAC_V6.BonificacionesCombustible
Imports GestionSeltefen.Models
Imports tsWPF.Utilidades.XML
Imports DevExpress.DocumentServices.ServiceModel.DataContracts
Imports tsIAP_Core
Imports ProcesosEIAC_V6
Imports GestionSeltefen.Enumeraciones

Partial Public Class ProcesosYListados

    ''' <summary>
    ''' None of the properties validates or derives anything, so String properties stay Nothing
    ''' until assigned, and consumers must handle Nothing and empty text themselves.
    ''' </summary>
    Public Class PolizaPowerBI
        ''' <summary>
        ''' As a non-nullable Integer, an unassigned value reads as 0 rather than Nothing.
        ''' </summary>
        Public Property NumeroPropuesta As Integer
        Public Property Poliza As String
        Public Property Suplemento As String
        Public Property CIFTomador As String
        Public Property Tomador As String
        Public Property CPO_Tomador As String
        Public Property DireccionTomador As String
        Public Property PoblacionTomador As String
        Public Property ProvinciaTomador As String
        ''' <summary>
        ''' The birth date and EdadTomador are stored independently, so nothing here keeps the age
        ''' consistent with the date.
        ''' </summary>
        Public Property FechaNacimientoTomador As Date?
        Public Property EdadTomador As Integer?
        Public Property IBAN As String
        Public Property Compania As String
        Public Property Agente As String
        Public Property SubAgente As String
        Public Property Ramo As String
        ''' <summary>
        ''' Año and Mes have no range check and default to 0 when not set.
        ''' </summary>
        Public Property Año As Integer
        Public Property Mes As Integer
        Public Property FechaAlta As Date?
        Public Property TlfTomador1 As String
        Public Property TlfTomador2 As String
        Public Property EmailTomador As String
        Public Property BienesAsegurados As String
        Public Property Matricula As String
        Public Property FechaBaja As Date?
        Public Property CausaBaja As String
        Public Property CiaNumeroPoliza As String
        ''' <summary>
        ''' Unlike the other dates, FechaEfecto is non-nullable, so an unset value is Date.MinValue
        ''' and cannot be told apart from a missing one by a Nothing test.
        ''' </summary>
        Public Property FechaEfecto As Date
        ''' <summary>
        ''' idRamo is non-nullable and defaults to 0, while idSubagente, idTipoCobro and the other
        ''' id properties are Integer?, where Nothing means no value.
        ''' </summary>
        Public Property idRamo As Integer
        Public Property idSubagente As Integer?
        Public Property idTipoCobro As Integer?
        ''' <summary>
        ''' NumeroSuplemento is also non-nullable, so an unassigned instance reports 0.
        ''' </summary>
        Public Property NumeroSuplemento As Integer
        Public Property idCausaBaja As Integer?
        Public Property FechaIncorporacionPropuesta As Date?
        ''' <summary>
        ''' This defaults to False when not set.
        ''' </summary>
        Public Property RechazoSuplemento As Boolean
        Public Property idMultitarificador As Integer?
        Public Property Coberturas As String
        Public Property Garantias As String
        Public Property Observaciones As String
        Public Property idTipoPago As Integer?
        Public Property FechaMandato As Date?
        Public Property NumeroDirectorio As Integer?
        Public Property DescripcionSuplemento As String
        Public Property idDuracion As Integer?
        Public Property idSituacion As Integer?
        Public Property idFicheroPresupuesto As Integer?
        Public Property FechaAceptacionPresupuesto As Date?
        Public Property idOrigenPresupuesto As Integer?
        Public Property ReferenciaSeltefen As String
        Public Property CodigoCia As String
        Public Property PlazoRetornoComision As Integer?
        Public Property FamiliaRamo As String
        Public Property TipoPago As String
        Public Property CodigoAgente As String
        Public Property CodigoSubAgente As String
        ''' <summary>
        ''' These counts are Long?, so Nothing (no count supplied) is distinct from an explicit 0.
        ''' </summary>
        Public Property DocumentosPendientesSubir As Long?
        Public Property DocumentosPendientesComprobar As Long?

    End Class

End Class
