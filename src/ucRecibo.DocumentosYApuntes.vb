' Handles the documents and accounting entries of the receipt control. Examinar and
' CancelarDocumento first resolve the focused row of gcGestiones into the shared doc field. They
' then attach a chosen file to that row's ficheros entity, or delete it.
' GeneraGestionImpresionRecibo records a management entry for the current receipt ra.
' GeneraApunteCobradoEnCiaYaFacturado creates an accounting entry for ra and updates its payment
' and cancellation fields, using the shared bd context and the dsc user.
Imports System.IO
Imports System.Windows
Imports DevExpress.Mvvm
Imports DevExpress.Utils.Extensions
Imports DevExpress.Xpf.Accordion.Themes
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports System.Data.Objects.SqlClient
Imports bdGestionSeltefen
Imports tsl5
Imports GestionSeltefen.Documentacion
Imports System.Data.Objects
Imports System.Windows.Threading
Imports System.Xaml.Permissions
Imports DevExpress.Xpf.Grid.Native
Imports DevExpress.XtraReports.Design
Imports tsWPF


Partial Public Class ucRecibo
    Inherits tsWPF.tsUserControl

    ''' <summary>
    ''' Only rows of type Impresion_de_Recibo or Envio_de_Documento_al_Asegurado accept a file. The
    ''' method commits only the grid edit and never calls SaveChanges itself.
    ''' </summary>
    Private Sub Examinar(sender As Object, e As RoutedEventArgs) Handles btFichero.DefaultButtonClick
        Try
            ' The new-item row is read before committing because after the commit the new-item
            ' handle no longer refers to that object. For an existing row, committing first pushes
            ' pending cell edits into the object before it is read.
            If gcGestiones.View.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
                doc = gcGestiones.GetRow(DataControlBase.NewItemRowHandle)
                gcGestiones.View.CommitEditing(True, False)
            Else
                gcGestiones.View.CommitEditing(True, False)
                doc = gcGestiones.GetFocusedRow()
            End If

            If Not doc Is Nothing AndAlso (doc.Tipo = TipoGestionEnum.Impresion_de_Recibo OrElse doc.Tipo = TipoGestionEnum.Envio_de_Documento_al_Asegurado) Then
                Dim dlgOpenFile As New Microsoft.Win32.OpenFileDialog()
                If dlgOpenFile.ShowDialog() Then
                    Dim fiFichero As New System.IO.FileInfo(dlgOpenFile.FileName)
                    ' The limit is 52,428,800 bytes. A file of exactly that size passes, and one
                    ' byte more is rejected.
                    If fiFichero.Length > 50 * 1024 * 1024 Then
                        tsWPF.tsmensajes.Advertir("El fichero no puede ser mayor de 50 Mb",,)
                        Exit Sub
                    End If

                    Dim datos As Byte() = File.ReadAllBytes(dlgOpenFile.FileName)
                    ' First throws if the TIPFIC.DOCPOL code is missing, and the Catch then
                    ' shows the error to the user.
                    Dim idtipoficheroPoliza = (From x In bd.enumeraciones Where x.Codigo = "TIPFIC.DOCPOL").First().idEnumeracion
                    ' An existing ficheros entity is reused, so choosing another file overwrites
                    ' its name, bytes and dates instead of adding a second record.
                    If doc.ficheros Is Nothing Then
                        doc.ficheros = New ficheros()
                    End If
                    doc.ficheros.NombreFichero = Path.GetFileName(dlgOpenFile.FileName)
                    doc.ficheros.Fichero = datos
                    doc.ficheros.Fecha = AhoraMysql(bd)
                    doc.ficheros.Descripcion = "Gestion de Recibos"
                    doc.ficheros.idTipo = idtipoficheroPoliza
                    doc.Fecha = AhoraMysql(bd)
                    ' First throws if dsc.idUsuario is not in usuarios, and the Catch then shows
                    ' that message.
                    doc.usuarios = bd.usuarios.First(Function(x) x.idUsuario = dsc.idUsuario)
                    gcGestiones.View.CommitEditing()
                    gcGestiones.RefreshRow(gcGestiones.View.FocusedRowHandle)

                End If
            Else
                ' With no row at all nothing happens. A row of another type gets the warning.
                If Not doc Is Nothing Then
                    tsWPF.tsmensajes.Advertir("No se puede modificar el fichero actual")
                End If

            End If
        Catch ex As Exception
            tsWPF.tsmensajes.Advertir(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Resolves the row exactly as Examinar does, then asks before deleting. On Yes the ficheros
    ''' entity is marked for deletion in bd and the row's reference is cleared.
    ''' </summary>
    Private Sub CancelarDocumento(sender As Object, e As RoutedEventArgs)
        Try
            If gcGestiones.View.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
                doc = gcGestiones.GetRow(DataControlBase.NewItemRowHandle)
                gcGestiones.View.CommitEditing(True, False)
            Else
                gcGestiones.View.CommitEditing(True, False)
                doc = gcGestiones.GetFocusedRow()
            End If

            If Not doc Is Nothing AndAlso (doc.Tipo = TipoGestionEnum.Impresion_de_Recibo OrElse doc.Tipo = TipoGestionEnum.Envio_de_Documento_al_Asegurado) Then
                If DXMessageBox.Show("¿Desea Eliminar el Documento Asociado?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    bd.ficheros.DeleteObject(doc.ficheros)
                    doc.ficheros = Nothing
                    gcGestiones.View.CommitEditing()
                    gcGestiones.RefreshRow(gcGestiones.View.FocusedRowHandle)
                End If
            Else
                If Not doc Is Nothing Then
                    DXMessageBox.Show("No se puede modificar el fichero actual")
                End If
            End If
        Catch ex As Exception
            tsWPF.tsmensajes.Advertir(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The bd parameter shadows the field of the same name, so the record goes into the passed
    ''' context. That context is saved at once through GuardarCambios. The record has no file,
    ''' Presencial communication, the current user and database time.
    ''' </summary>
    Sub GeneraGestionImpresionRecibo(ByVal bd As gestionseltefenEntities, ByVal tipo As bdGestionSeltefen.TipoGestionEnum)
        Dim gr As New gestionesrecibos()
        With gr
            .idRecibo = ra.idRecibo
            .idFichero = Nothing

            .Tipo = tipo
            .FormaComunicacion = FormaComunicacionEnum.Presencial
            ' For example, tipo Impresion_de_Recibo gives "Impresion de Recibo Presencial".
            .GestionesRealizadas = tipo.ToString().Replace("_", " ") & " " & FormaComunicacionEnum.Presencial.ToString().Replace("_", " ")
            .idUsuario = dsc.idUsuario
            .Fecha = bd.AhoraMysql

        End With
        bd.gestionesrecibos.AddObject(gr)
        bd.GuardarCambios()

    End Sub
    ''' <summary>
    ''' The method has no Try, so a missing enumeration code or a failure in generating the entry
    ''' propagates to the caller.
    ''' </summary>
    Private Sub GeneraApunteCobradoEnCiaYaFacturado(Optional MuestraMensajeYaGenerado As Boolean = True)
        Dim idModoPagoComRec = (From x In bd.enumeraciones Where x.Codigo = "CABA.PGO").First().idEnumeracion
        If ra.FechaFacturacion IsNot Nothing Then
            'comprobamos si ya existe un apunte generado por pago de pagador
            Dim aps = (From x As aplicacionesasientos In bd.aplicacionesasientos
                       Where x.Tipo = CType(Enums.TipoAplicacionAsientoEnum.Recibos, Integer?) AndAlso x.idAplicacion = ra.idRecibo).FirstOrDefault()
            ' A Recibos-type link to this receipt means an entry already exists, so none is
            ' generated. Passing False makes this repeat call silent.
            If aps IsNot Nothing Then
                If MuestraMensajeYaGenerado Then
                    tsWPF.tsmensajes.Advertir("Ya se generó un asiento por pago en la compañía de este recibo.",,)
                End If

            Else
                ' .Date drops the time, so a call at 14:30 compares the financial years against
                ' 00:00 of today.
                Dim fechaHoy As Date = AhoraMysql(bd).Date
                Dim CausasApunte = (From p In bd.conceptosapuntes).ToList()
                Dim tiposapuntes = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "TIPP").ToList()
                ' Needs a year that covers today and has no closing date. If none exists,
                ' AbreEjercicio opens one for today.
                Dim ejercicio = (From x As ejercicioscontables In bd.ejercicioscontables
                                 Where x.FechaInicio <= fechaHoy AndAlso x.FechaFin >= fechaHoy AndAlso x.FechaCierre Is Nothing).FirstOrDefault
                If ejercicio Is Nothing Then
                    ejercicio = ejercicioscontables.AbreEjercicio(bd, fechaHoy)
                End If
                Dim asiento = asientos.GeneraAsientoReciboPagadoEnCiaYaFacturado(bd, ra, ejercicio.idEjercicio)

                ' Only an already cancelled receipt is touched here. The policy's cancellation
                ' date and cause are cleared, and the receipt's cancellation is reset to now with
                ' cause CABA.PGO.
                If ra.FechaBaja IsNot Nothing Then
                    ra.polizassg.FechaBaja = Nothing
                    ra.polizassg.idCausaBaja = Nothing
                    ra.FechaBaja = Now
                    ra.idCausaBaja = (From x In bd.enumeraciones Where x.Codigo = "CABA.PGO").First.idEnumeracion
                End If
                ' The payment type is always set to TIPP.CIA, while an existing FechaPago is kept.
                ra.idTipoPago = (From X In bd.enumeraciones Where X.Codigo = "TIPP.CIA").First().idEnumeracion
                If ra.FechaPago Is Nothing Then
                    ra.FechaPago = Now
                End If
                bd.SaveChanges()
                tsWPF.tsmensajes.Advertir("Se ha generado correctamente el asiento " & asiento.idAsiento.ToString(),,)
            End If
        Else
            ' A receipt without FechaFacturacion gets only this warning, and nothing is changed or
            ' saved.
            tsWPF.tsmensajes.Advertir("El recibo no está facturado, por lo que no se puede generar el asiento de descobro",,)
        End If
    End Sub

End Class
