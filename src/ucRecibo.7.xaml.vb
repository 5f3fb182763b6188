Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.XtraReports.UI
Imports GestionSeltefen.bdGestionSeltefen
Imports GestionSeltefen.cIntegracionZurich
Imports GestionSeltefen.cPortal
Imports GestionSeltefen.perfiles
Imports GestionSeltefen.Windows
Imports tsl5

Partial Public Class ucRecibo
    Inherits tsWPF.tsUserControl

#Region "Subvistas"

    ''' <summary>
    ''' These grids and views back the receipt's claims, insurer and agent settlements, payment
    ''' adjustments and change-log tabs.
    ''' </summary>
    Friend WithEvents gcSiniestro As tsWPF.tsGridControl

    Friend WithEvents gcLiquidacionesCia As tsWPF.tsGridControl

    Friend WithEvents tvLiquidacionesCia As tsWPF.tsTableView

    Friend WithEvents gcLiquidacionesAgente As tsWPF.tsGridControl

    Friend WithEvents tvliquidacionesagentes As tsWPF.tsTableView


    Friend WithEvents gcRegularizacionesAgente As tsWPF.tsGridControl

    Friend WithEvents tvregularizacionespagosagentes As tsWPF.tsTableView

    Friend WithEvents gcLogs As tsWPF.tsGridControl

    Friend WithEvents tvLogs As tsWPF.tsTableView

#End Region


End Class
