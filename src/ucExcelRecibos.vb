' Lets the user map fields of receipt records to spreadsheet column letters, then fills an
' existing workbook with the matching receipt data, row by row. EstableceDCPrincipal builds the
' field list from the receipt view type, and the user sets a column letter on each entry.
' RellenaExcel reads that same list and asks for an input file and an output path. It then looks
' up a receipt for the policy number in each row and writes the mapped values. Rows with no match
' are painted red, and the result is saved as xlsx and opened.
Imports tsWPF
Imports tsl5
Imports tsl5.Extensiones
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Data
Imports DevExpress.Xpf.Grid
Imports DevExpress.Spreadsheet

Public Class ucExcelRecibos

	''' <summary>
	''' One mappable field: the receipt field name and the column letter chosen for it. An empty
	''' Columna means the field is not written.
	''' </summary>
	Private Class CampoRecibo
		Property NombreCampo As String
		Property Columna As String = ""
	End Class

	Private bd As bdGestionSeltefen.gestionseltefenEntities
	''' <summary>
	''' Filled by EstableceDCPrincipal and read by RellenaExcel, which only uses entries whose
	''' Columna is not empty.
	''' </summary>
	Dim ListaCampos As New List(Of CampoRecibo)


#Region "Implementación rutinas heredadas"

	Public Overrides ReadOnly Property idRegistroAplicacionActual As String
		Get
			Return "ExcelRecibos"
		End Get
	End Property

	Public Overrides ReadOnly Property DescripcionRegistro As String
		Get
			Return "Excel Con Datos de Recibos"
		End Get
	End Property

	Public Overrides ReadOnly Property NombreTablaBase As String
		Get
			Return ""
		End Get
	End Property

	Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)

	End Sub

	Public Overrides Sub EstableceTitulo()
		docpanel.Caption = "Rellenar Excel con Datos del Recibo"
	End Sub

	Public Overrides Sub Cargado()

	End Sub

	''' <summary>
	''' Field names come from ObtieneCampos on the receipt view type. Any name containing "tmp" in
	''' any letter case is dropped, and the rest are sorted alphabetically. The single "GENERAR
	''' EXCEL" action is preselected, so EjecutarAccion receives idAccion 1.
	''' </summary>
	Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As Comun.EstadosAplicacion

		Dim t As Type = GetType(bdGestionSeltefen.vf_recibosextendidos_ti)

		Dim Lista As List(Of String) = ObtieneCampos(t)

		For Each c In Lista.Where(Function(x) Not x.ToLower.Contains("tmp")).OrderBy(Function(x) x)
			Dim rc As New CampoRecibo
			With rc
				.NombreCampo = c
			End With
			ListaCampos.Add(rc)
		Next

		gc.ItemsSource = ListaCampos
		Dim OrigenDatosAcciones2 As New List(Of Accion)
		OrigenDatosAcciones2.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR EXCEL"})

		ContenedorAplicacion.cbAcciones.ItemsSource = OrigenDatosAcciones2
		ContenedorAplicacion.beAcciones.EditValue = OrigenDatosAcciones2.First().idAccion
		Return Comun.EstadosAplicacion.Estándar
	End Function

	Public Overrides Function ObtieneBD() As Object
		bd = bdGestionSeltefen.gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
		Return bd
	End Function

	Public Overrides Function ObtienePermisos() As Permisos
		Dim oPermisos As Permisos = bdGestionSeltefen.Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", bdGestionSeltefen.Utilidades.dsc.idUsuario)
		' Whatever the loaded permissions allow, deleting and creating records are switched off
		' here.
		oPermisos.Eliminar = False
		oPermisos.Nuevos = False
		Return oPermisos
	End Function

	''' <summary>
	''' Only action 1 is handled. The splash screen is closed both after success and on error, so it
	''' does not stay open.
	''' </summary>
	Private Sub ucExcelRecibos_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles Me.EjecutarAccion
		Select Case idAccion
			Case 1
				Try
					RellenaExcel()
					If DXSplashScreen.IsActive Then
						DXSplashScreen.Close()
					End If
				Catch ex As Exception
					If DXSplashScreen.IsActive Then
						DXSplashScreen.Close()
					End If
					DXMessageBox.Show(ex.Message, "Atención")
				End Try
		End Select
	End Sub

#End Region

	''' <summary>
	''' Reads the settings from the editors and validates them, then fills the sheet until it
	''' reaches a row whose policy cell is empty. Any exception outside the per-row handler is shown
	''' as a message.
	''' </summary>
	Private Sub RellenaExcel()
		Try
			Dim hoja As Integer = teNumeroHoja.EditValue
			Dim filarotulos As Integer = teFilaRotulos.EditValue
			Dim NumCaracteresPoliza As Integer = teNumCaracteres.EditValue
			Dim filaInicio As Integer = tePrimeraFila.EditValue
			Dim numerrores As Integer = 0
			' Only fields with a column letter take part, both for the header row and for each
			' data row.
			Dim lcarga = From x In ListaCampos Where x.Columna.NothingAVacio <> ""
			If lcarga.Count = 0 Then
				Throw New Exception("Es necesario marcar alguna columna de algún campo")
			End If

			If teColumnaPoliza.EditValue Is Nothing OrElse teColumnaPoliza.EditValue = "" Then
				Throw New Exception("La columna del nº de póliza es obligatoria")
			End If

			Dim CPoliza As String = teColumnaPoliza.EditValue

			Dim FD = New Microsoft.Win32.OpenFileDialog()
			FD.CheckPathExists = True
			FD.Filter = "Documento Excel|*.xlsx;*.xls;*.csv"
			FD.Title = "Seleccione el Documento a rellenar"


			If FD.ShowDialog() Then
				Dim sfd As New Microsoft.Win32.SaveFileDialog
				sfd.Filter = "Fichero Excel (*.xlsx)|*.xlsx"
				sfd.DefaultExt = ".xml"
				sfd.FileName = "Relleno.xlsx"
				sfd.Title = "Seleccione el la ruta para el fichero relleno"
				If sfd.ShowDialog Then
					If Not DXSplashScreen.IsActive Then
						DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
					End If
					DXSplashScreen.SetState("Generando Fichero Excel ...")
					Using bdCN = bdGestionSeltefen.gestionseltefenEntities.NuevoContextoCN(False, False, Nothing, True, Nothing)
					Using wkb As New Workbook

					wkb.LoadDocument(FD.FileName)

					' Header names go in row filarotulos of each mapped column. For example,
					' column "C" and row 1 give cell "C1". A value of 0 or less skips the headers.
					If filarotulos > 0 Then
						For Each campo In lcarga
							wkb.Worksheets(hoja).Cells(campo.Columna & filarotulos).Value = campo.NombreCampo
						Next
					End If

					Dim lr As List(Of bdGestionSeltefen.vf_recibosextendidos_ti)

					' All receipts are loaded once into memory, so each row's lookup is a LINQ
					' query over this list rather than a database query.
					lr = bdCN.vf_recibosextendidos_ti.ToList()

					Dim bHayErrores As Boolean = False
					' Because this is a Do loop, the first data row is always processed. The loop
					' ends when the policy cell of the next row reads as an empty string.
					Do
						DXSplashScreen.SetState("Rellenando Fila " & filaInicio.ToString & "...")
						Try
							Dim arl = New With {.NumPoliza = ""}
							With arl
								.NumPoliza = wkb.Worksheets(hoja).Cells(CPoliza + filaInicio.ToString).Value.ToString
								Dim NP As String = .NumPoliza
								' When NumCaracteresPoliza is above 0, the policy number is
								' brought to exactly that length. With 6, "12345678" keeps its
								' last six characters as "345678", and "123" is padded to
								' "000123".
								If NumCaracteresPoliza > 0 Then
									If NP.Length > NumCaracteresPoliza Then
										.NumPoliza = NP.Substring(NP.Count - NumCaracteresPoliza)
									End If
									If NP.Length < NumCaracteresPoliza Then
										.NumPoliza = NP.PadLeft(NumCaracteresPoliza, "0")
									End If
								End If
							End With
							Dim or_recibo As bdGestionSeltefen.vf_recibosextendidos_ti = Nothing
							' With the force option, the receipt with the highest idRecibo for the
							' policy wins, ignoring cancellation dates. BuscarSin0 compares the
							' stored number after stripping its leading zeros.
							If ceForzarUltimoRecibo.IsChecked Then
								If BuscarSin0.IsChecked Then
									or_recibo = (From x In lr Where x.NumeroPoliza IsNot Nothing AndAlso x.NumeroPoliza.TrimStart("0") = arl.NumPoliza Order By x.idRecibo Descending).FirstOrDefault
								Else
									or_recibo = (From x In lr Where x.NumeroPoliza IsNot Nothing AndAlso x.NumeroPoliza = arl.NumPoliza Order By x.idRecibo Descending).FirstOrDefault
								End If
							Else
								' Otherwise, the newest active receipt and the newest cancelled
								' one (FechaBaja set) are found, each ordered by FechaEfecto and
								' then NumeroSuplemento.
								If BuscarSin0.IsChecked Then
									Dim arbr_n = (From x In lr Where x.NumeroPoliza IsNot Nothing AndAlso x.NumeroPoliza.TrimStart("0") = arl.NumPoliza And Not x.FechaBaja.HasValue Order By x.FechaEfecto Descending, x.NumeroSuplemento Descending).FirstOrDefault
									Dim arbr_s = (From x In lr Where x.NumeroPoliza IsNot Nothing AndAlso x.NumeroPoliza.TrimStart("0") = arl.NumPoliza And x.FechaBaja.HasValue Order By x.FechaEfecto Descending, x.NumeroSuplemento Descending).FirstOrDefault
									' The cancelled receipt is chosen only when its FechaEfecto is
									' strictly later, so on equal dates the active one wins. When
									' neither exists, or_recibo stays Nothing.
									If arbr_n IsNot Nothing AndAlso arbr_s IsNot Nothing Then
										If arbr_s.FechaEfecto > arbr_n.FechaEfecto Then
											or_recibo = arbr_s
										Else
											or_recibo = arbr_n
										End If

									Else
										If arbr_n Is Nothing AndAlso arbr_s IsNot Nothing Then
											or_recibo = arbr_s
										End If
										If arbr_s Is Nothing AndAlso arbr_n IsNot Nothing Then
											or_recibo = arbr_n
										End If
									End If

								Else
									' Same selection as above, but the policy number must match
									' exactly, leading zeros included.
									Dim arbr_n = (From x In lr Where x.NumeroPoliza IsNot Nothing AndAlso x.NumeroPoliza = arl.NumPoliza And Not x.FechaBaja.HasValue Order By x.FechaEfecto Descending, x.NumeroSuplemento Descending).FirstOrDefault
									Dim arbr_s = (From x In lr Where x.NumeroPoliza IsNot Nothing AndAlso x.NumeroPoliza = arl.NumPoliza And x.FechaBaja.HasValue Order By x.FechaEfecto Descending, x.NumeroSuplemento Descending).FirstOrDefault
									If arbr_n IsNot Nothing AndAlso arbr_s IsNot Nothing Then
										If arbr_s.FechaEfecto > arbr_n.FechaEfecto Then
											or_recibo = arbr_s
										Else
											or_recibo = arbr_n
										End If

									Else
										If arbr_n Is Nothing AndAlso arbr_s IsNot Nothing Then
											or_recibo = arbr_s
										End If
										If arbr_s Is Nothing AndAlso arbr_n IsNot Nothing Then
											or_recibo = arbr_n
										End If
									End If

								End If
							End If


							If or_recibo IsNot Nothing Then
								For Each campo In lcarga
									' Values are read by reflection using the field name, which
									' matches because the names were taken from this same type.
									wkb.Worksheets(hoja).Cells(campo.Columna + filaInicio.ToString).SetValue(or_recibo.GetType().GetProperty(campo.NombreCampo).GetValue(or_recibo))
								Next
							Else
								' A row with no matching receipt is flagged and its font turned
								' red, and the loop goes on with the next row.
								bHayErrores = True
								wkb.Worksheets(hoja).Rows(filaInicio.ToString).Font.Color = System.Drawing.Color.Red
							End If
						Catch ex As Exception
							' Any failure inside one row is counted and that row is skipped, so
							' one bad cell does not stop the rest of the sheet.
							numerrores += 1
						End Try
						filaInicio += 1
					Loop While wkb.Worksheets(hoja).Cells(CPoliza + filaInicio.ToString).Value.ToString <> ""

					For Each campo In lcarga
						wkb.Worksheets(hoja).Columns(campo.Columna).AutoFitColumns()
					Next

					DXSplashScreen.SetState("Guardando Fichero ...")

					' The workbook is saved as xlsx to the chosen path, whatever the format of the
					' loaded file.
					IO.File.WriteAllBytes(sfd.FileName, wkb.SaveDocument(DocumentFormat.Xlsx))
					If DXSplashScreen.IsActive Then
						DXSplashScreen.Close()
					End If
					' There are two separate warnings: numerrores counts rows that threw an
					' exception, and bHayErrores marks rows with no receipt.
					If numerrores > 0 Then
						DXMessageBox.Show("Atención puede que haya campos que no hayan podido ser rellenados", "Atención")
					End If
					If bHayErrores Then
						DXMessageBox.Show("Atención, las filas con recibos no encontrados en la bd se han resaltado en rojo", "Atención")
					End If
					Process.Start(sfd.FileName)
					End Using
					End Using
				End If

			End If
		Catch ex As Exception
			If DXSplashScreen.IsActive Then
				DXSplashScreen.Close()
			End If
			DXMessageBox.Show(ex.Message, "Atención")
		End Try
	End Sub

End Class
