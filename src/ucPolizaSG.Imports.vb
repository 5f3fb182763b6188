Imports bdGestionSeltefen
Imports tsWPF
Imports tsl5
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Dialogs
Imports System.Data.Objects.SqlClient
Imports DevExpress.Data
Imports DevExpress.Xpf.Spreadsheet
Imports DevExpress.XtraPrinting
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Bars
Imports AccesoWSZurichDocumentos

Partial Public Class ucPolizaSG
    Inherits tsUserControl

End Class
