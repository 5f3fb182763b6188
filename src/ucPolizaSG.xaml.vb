' Partial WPF user control for one S.G. policy record. The constructor keeps the policy,
' supplement and log ids, and the overridden properties give the tsUserControl base its registry
' key, description and base table name.
Imports System.Windows.Controls

Partial Public Class ucPolizaSG
    Inherits tsWPF.tsUserControl

    Private tbAlerta As TextBlock

    Private bd As bdGestionSeltefen.gestionseltefenEntities
    Private _idPolizaSuplemento As Nullable(Of Integer)
    Private _idPoliza As Nullable(Of Integer)

    ''' <summary>
    ''' Registro de log con el que se abre la póliza.
    ''' </summary>
    Friend _idLog As Nullable(Of Integer)

    Private ra As bdGestionSeltefen.polizassg

    ''' <summary>
    ''' The ids are stored before InitializeComponent, so they are already set when the
    ''' designer-built components are created.
    ''' </summary>
    Public Sub New(idPoliza As Nullable(Of Integer), Optional idPolizaSuplemento As Nullable(Of Integer) = Nothing, Optional idLog As Nullable(Of Integer) = Nothing)
        MyBase.New()
        _idPolizaSuplemento = idPolizaSuplemento
        _idPoliza = idPoliza
        _idLog = idLog
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub 'New

    ''' <summary>
    ''' Outside the Nuevo state, DataContext must hold a polizassg, or the cast and idPoliza access
    ''' fail. For example, idPoliza 15 with log 3 gives "PolizaSG.15 R.C.:3", and without a log it
    ''' gives "PolizaSG.15".
    ''' </summary>
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = tsWPF.Comun.EstadosAplicacion.Nuevo Then
                Return "Poliza.Nuevo"
            Else
                If _idLog.HasValue Then
                    Return "PolizaSG." & DirectCast(Me.DataContext, bdGestionSeltefen.polizassg).idPoliza.ToString & " R.C.:" & _idLog.ToString
                Else
                    Return "PolizaSG." & DirectCast(Me.DataContext, bdGestionSeltefen.polizassg).idPoliza.ToString
                End If

            End If

        End Get
    End Property

    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Pólizas S.G."

        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase() As String
        Get
            Return "polizassg"

        End Get
    End Property


    Private GuardadoIniciado As Boolean

End Class
