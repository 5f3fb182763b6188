' Partial code-behind of a receipt user control: the constructor stores the optional receipt, log
' and policy ids, and the overridden properties report the record key, description and base table
' name.
Imports DevExpress.Xpf.Grid
Imports bdGestionSeltefen
Imports tsWPF
Imports DevExpress.Xpf.LayoutControl
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Core

Partial Public Class ucRecibo
	Inherits tsUserControl

	' No cambiar el nombre de bd 
	Dim Private bd As gestionseltefenEntities
	Friend _idRecibo As Integer?
	Dim ra As recibos
	Dim doc As gestionesrecibos
	Private _idlog As Integer?
	Private _idPoliza As Integer?
    Private GenerarAsientoPagoCIA As Boolean = False
    Private FechaBajaAnt As Date?
    Private tbAlerta As TextBlock

    ''' <summary>
    ''' All three ids default to Nothing, so calling New() with no arguments leaves every id empty.
    ''' </summary>
    Public Sub New(Optional ByVal idRecibo? As Integer = Nothing, Optional ByVal idLog As Integer? = Nothing, Optional ByVal idPoliza As Integer? = Nothing)
        InitializeComponent()
        _idRecibo = idRecibo
        _idPoliza = idPoliza
        _idlog = idLog
    End Sub


    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
		Get
            ' A new record gets a fixed key. Otherwise the key uses the idRecibo of DataContext,
            ' which must then be a recibos object or DirectCast throws.
            If Estado = Comun.EstadosAplicacion.Nuevo Then
                Return "Recibos.Nuevo"
            Else
                ' A log id is appended after " R.C.:", so receipt 15 with log 3 gives "Recibos.15
                ' R.C.:3".
                If _idlog.HasValue Then
                    Return "Recibos." & DirectCast(DataContext, recibos).idRecibo.ToString & " R.C.:" & _idlog.ToString
                Else
                    Return "Recibos." & DirectCast(DataContext, recibos).idRecibo.ToString
                End If
            End If
        End Get
	End Property

	Public Overrides ReadOnly Property DescripcionRegistro As String
		Get
			Return "Recibos"
		End Get
	End Property
	Public Overrides ReadOnly Property NombreTablaBase As String
		Get
			Return "recibos"
		End Get
	End Property


End Class
