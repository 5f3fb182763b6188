' Fills the editor's lookup combo boxes from bd, with some lists filtered by the current record
' ra, and then titles the hosting dialog or document panel according to whether a policy is being
' edited or created.
Imports DevExpress.Xpf.Editors.Validation

Partial Public Class ucPolizaSG
    Inherits tsWPF.tsUserControl


    Public Overloads Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        ' Agents with a FechaBaja are excluded unless the record already uses them, so an existing
        ' policy still shows its agent; ToList runs the query before the in-memory sort.
        Me.cbAgente.ItemsSource = bd.agentes.Where(Function(x) x.FechaBaja = Nothing Or x.idAgente = ra.idAgente).ToList.OrderBy(Function(x) x.Nombre)
        Me.cbcompania.ItemsSource = bd.companias.Where(Function(x) x.FechaBaja = Nothing Or x.idCompania = ra.idCompania).ToList.OrderBy(Function(x) x.Nombre)
        Me.cbRamo.ItemsSource = bd.ramos.ToList.OrderBy(Function(x) x.Descripcion)
        Me.cbCausaBaja.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "CABA").ToList.OrderBy(Function(x) x.Descripcion)
        Me.cbTipoCobro.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "TCO").ToList.OrderBy(Function(x) x.Descripcion)
        Me.cbTipoPago.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "TIPP").ToList.OrderBy(Function(x) x.Descripcion)
        Me.cbSexo.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "SEXO").ToList.OrderBy(Function(x) x.Descripcion)
        ' Hidden durations are dropped unless they are the record's current one.
        Me.cbDuracion.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "DUR" AndAlso (x.Oculto = False Or x.idEnumeracion = ra.idDuracion)).ToList.OrderBy(Function(x) x.Descripcion)
        Me.cbTipoGestion.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "TGP").ToList.OrderBy(Function(x) x.Descripcion)
        ' Document types depend on the branch, so when idRamo is zero or negative, cbTipoDocumento
        ' keeps whatever ItemsSource it already had.
        If ra.idRamo > 0 Then
            Me.cbTipoDocumento.ItemsSource = bd.documentosasolicitar.Where(Function(x) x.idRamo = ra.idRamo).Select(Function(y) New With {.idDocumento = y.idDocumento, .Descripcion = y.enumeraciones.Descripcion}).ToList
        End If
    End Sub

    Public Overloads Overrides Sub EstableceTitulo()
        ' Without a docpanel, the control sits in a dxwGenerica window, and that window's title is
        ' set instead.
        If docpanel Is Nothing Then
            Dim DlgVen = CType(Window.GetWindow(Me), tsWPF.dxwGenerica)
            DlgVen.Title = "Agregar nueva póliza"
        Else
            If Estado = tsWPF.Comun.EstadosAplicacion.Editando Then
                ' A log id is appended: for policy 15 with log 3, the caption is "PolizaSG 15 RC:
                ' 3".
                If _idLog.HasValue Then
                    Dim ra As bdGestionSeltefen.polizassg = CType(Me.DataContext, bdGestionSeltefen.polizassg)
                    docpanel.Caption = "PolizaSG " & ra.idPoliza.ToString & " RC: " & _idLog.ToString
                    docpanel.Tag = "PolizaSG.RC." & ra.idPoliza.ToString & "RC: " & _idLog.ToString
                Else
                    Dim ra As bdGestionSeltefen.polizassg = CType(Me.DataContext, bdGestionSeltefen.polizassg)
                    docpanel.Caption = "PolizaSG " & ra.idPoliza.ToString
                    docpanel.Tag = "PolizaSG." & ra.idPoliza.ToString
                End If
            Else
                ' Any state other than Editando is titled as new.
                docpanel.Caption = "PolizaSG Nuevo"
                docpanel.Tag = "PolizaSG.Nuevo"
            End If
        End If
    End Sub

End Class
