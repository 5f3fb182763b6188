Imports bdGestionSeltefen
Imports tsWPF.Comun
Imports Microsoft.Win32
Imports tsl5
Imports tsWPF
Imports DevExpress.Document.Processor
Imports DevExpress.Xpf.RichEdit
Imports DevExpress.Xpf.Spreadsheet
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports System.Data.Objects.SqlClient
Imports DevExpress.XtraReports.UI
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraPrinting.Drawing
Imports ProcesosEIAC_V6
Imports GestionSeltefen.clsLiquidacion
Imports System.Data.SqlClient
Imports AccesoWSZurichDocumentos.Codigos
Imports DevExpress.Xpf.Bars
Imports System.Data.Objects
Imports BouncyCastle.Asn1
Partial Public Class ucRecibo
    Inherits tsUserControl

End Class
