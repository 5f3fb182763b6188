Imports bdGestionSeltefen
Imports DevExpress.Xpf.Grid
Imports tsWPF

Partial Public Class ucSiniestro

    Inherits tsUserControl

    ''' <summary>
    ''' Same as btFichero: shared in-cell editor settings, not a single combo box.
    ''' </summary>
    Friend WithEvents cbTipoGestion As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents biBuscarTipoGestion As DevExpress.Xpf.Editors.ButtonInfo
    Friend WithEvents gcEditar As tsGridColumn
    Friend WithEvents teCantPag As DevExpress.Xpf.Editors.TextEdit

End Class
