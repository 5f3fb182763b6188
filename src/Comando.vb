Imports System.Windows.Input

''' <summary>
''' Bundles the command text with the dxwInicio window, because ICommand.Execute passes only one
''' object.
''' </summary>
Public Class ParametroComando
    Private mVentanaInicio As dxwInicio
    Private sComando As String

    Public Property ComandoAEjecutar() As String
        Get
            Return Me.sComando
        End Get
        Set(ByVal obj_val As String)
            Me.sComando = obj_val
        End Set
    End Property

    Public Property VentanaInicio() As dxwInicio
        Get
            Return Me.mVentanaInicio
        End Get
        Set(ByVal valor As dxwInicio)
            Me.mVentanaInicio = valor
        End Set
    End Property

    Public Sub New(ByVal Cmd As String, ByVal vi As dxwInicio)
        sComando = Cmd
        mVentanaInicio = vi
    End Sub

End Class

Public Class Comando
    Implements ICommand

    Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    Sub Execute(parameter As Object) Implements ICommand.Execute
        Try
            ' The parameter must be a ParametroComando; any other object, or Nothing, throws and
            ' ends in the catch below.
            Dim PC As ParametroComando = parameter

            Dim sComandoAEjecutar As String = PC.ComandoAEjecutar

            Dim sClase As String = tsl5.Utilidades.Ttagi(sComandoAEjecutar, "CLASE")

            ' An empty CLASE value makes Execute do nothing.
            If sClase <> "" Then
                Dim sSub As String
                Dim sClassType As Type
                Dim sName As String = tsl5.Utilidades.Ttagi(sComandoAEjecutar, "ENS")
                Dim sParam As String
                Dim appD As AppDomain = Nothing

                ' With an ENS value, the class is loaded from that file's bytes into a separate
                ' AppDomain, and GetType ignores case. Without ENS, FindType resolves the class
                ' name instead.
                If sName <> "" Then

                    appD = AppDomain.CreateDomain("jalberen", Nothing)

                    Dim assembly() As Byte = System.IO.File.ReadAllBytes(sName)

                    sClassType = appD.Load(assembly).GetType(sClase, False, True)

                Else
                    sClassType = tsl5.Utilidades.FindType(sClase)
                End If

                sSub = tsl5.Utilidades.Ttagi(sComandoAEjecutar, "SUB")
                sParam = tsl5.Utilidades.Ttagi(sComandoAEjecutar, "PAR")

                Try
                    ' The method named by SUB is invoked as a static call. If it takes parameters,
                    ' it gets the window, Comun.dcfg, Comun.dcn, dsc and the full command text,
                    ' five in all. A non-empty PAR string is put first, making six.
                    If sClassType.GetMethod(sSub).GetParameters.Count = 0 Then
                        sClassType.GetMethod(sSub).Invoke(Nothing, Nothing)
                    Else
                        If sParam = "" Then
                            sClassType.GetMethod(sSub).Invoke(Nothing, New Object() {PC.VentanaInicio, Comun.dcfg, Comun.dcn, bdGestionSeltefen.Utilidades.dsc, sComandoAEjecutar})
                        Else
                            sClassType.GetMethod(sSub).Invoke(Nothing, New Object() {sParam, PC.VentanaInicio, Comun.dcfg, Comun.dcn, bdGestionSeltefen.Utilidades.dsc, sComandoAEjecutar})
                        End If
                    End If
                Finally
                    ' Runs in Finally so the domain created for ENS is unloaded even when the
                    ' invocation throws.
                    If appD IsNot Nothing Then AppDomain.Unload(appD)
                End Try

            End If
        Catch e As Exception
            ' Any failure, from reading the tags to the invoked method itself, only shows its
            ' message and is never rethrown.
            MsgBox(e.Message)
        End Try
    End Sub

    Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' CanExecuteChanged is never raised here, so bound controls always stay enabled.
        Return True
    End Function
End Class
