Imports bdGestionSeltefen
Imports DevExpress.Xpf.Grid
Imports tsWPF

Partial Public Class ucSiniestro

    Inherits tsUserControl

End Class
