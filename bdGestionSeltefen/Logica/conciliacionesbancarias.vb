' Bank reconciliation: an entry line (apuntes) or a bank movement (movimientosbancarios) is reconciled when it belongs
' to a reconciliation (idConciliacion). The screen sets ConciliacionActual_TMP on the rows it shows; ticking Conciliado
' puts the row in that reconciliation and unticking takes it out. A row reconciled in another one shows where
' (ConciliadoEn) and is not moved.
Partial Public Class conciliacionesbancarias
    Friend ReadOnly Property Referencia As String
        Get
            Dim t = $"{Mes} {Año}".Trim
            Return If(t = "", "Conciliación " & idconciliacion, t)
        End Get
    End Property

    Friend Shared Function Marca(actual As conciliacionesbancarias, de As conciliacionesbancarias, valor As Boolean) As conciliacionesbancarias
        If actual Is Nothing Then Return de
        If valor AndAlso de Is Nothing Then Return actual
        If Not valor AndAlso de Is actual Then Return Nothing
        Return de
    End Function
End Class

Partial Public Class apuntes
    <NotMapped> Public Property ConciliacionActual_TMP As conciliacionesbancarias
    <NotMapped> Public Property Conciliado As Boolean
        Get
            Return conciliacionesbancarias IsNot Nothing
        End Get
        Set(value As Boolean)
            Dim c = Global.bdGestionSeltefen.conciliacionesbancarias.Marca(ConciliacionActual_TMP, conciliacionesbancarias, value)
            If c Is conciliacionesbancarias Then Return
            conciliacionesbancarias = c
            If c Is Nothing Then idConciliacion = Nothing
        End Set
    End Property
    <NotMapped> Public ReadOnly Property ConciliadoEn As String
        Get
            Dim c = conciliacionesbancarias
            Return If(c Is Nothing OrElse c Is ConciliacionActual_TMP, Nothing, c.Referencia)
        End Get
    End Property
End Class

Partial Public Class movimientosbancarios
    <NotMapped> Public Property ConciliacionActual_TMP As conciliacionesbancarias
    <NotMapped> Public Property Conciliado As Boolean
        Get
            Return conciliacionesbancarias IsNot Nothing
        End Get
        Set(value As Boolean)
            Dim c = Global.bdGestionSeltefen.conciliacionesbancarias.Marca(ConciliacionActual_TMP, conciliacionesbancarias, value)
            If c Is conciliacionesbancarias Then Return
            conciliacionesbancarias = c
            If c Is Nothing Then idConciliacion = Nothing
        End Set
    End Property
    <NotMapped> Public ReadOnly Property ConciliadoEn As String
        Get
            Dim c = conciliacionesbancarias
            Return If(c Is Nothing OrElse c Is ConciliacionActual_TMP, Nothing, c.Referencia)
        End Get
    End Property
End Class
