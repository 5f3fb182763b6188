Imports tsWPF

Partial Public Class ucExtractosBancarios
End Class
