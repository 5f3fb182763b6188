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

#End Region


End Class
