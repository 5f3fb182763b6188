' Sets length limits on the policyholder fields when the control loads, and turns function-key
' presses into numbered action codes for ucPolizaSG_EjecutarAccionAsync. Each mapped key first
' calls ValidaControlObjetoActual, so the current control is validated before the action runs.
Imports System.Windows.Input

Partial Public Class ucPolizaSG
    Inherits tsWPF.tsUserControl

#Disable Warning IDE1006 ' Estilos de nombres
#Enable Warning IDE1006 ' Estilos de nombres

    ''' <summary>
    ''' Caps each policyholder field at its length and sets ucPolizasSG as the search control type.
    ''' </summary>
    Public Overrides Sub Cargado()
        teCifTomador.MaxLength = 20
        tbRazonSocialTomador.MaxLength = 100
        tbDomicilioTomador.MaxLength = 200
        tbTelefonoTomador1.MaxLength = 30
        tbTelefonoTomador2.MaxLength = 30
        tbEmailTomador.MaxLength = 100
        beCodigoPostalTomador.MaxLength = 10
        tbProvinciaTomador.MaxLength = 80
        tbPoblacionTomador.MaxLength = 80
        Tipo_ucControlBusqueda = GetType(ucPolizasSG)
    End Sub
    ''' <summary>
    ''' Action codes differ from key numbers: F9 sends 3, F11 sends 4 and F12 sends 6, while F7
    ''' sends 7.
    ''' </summary>
    Private Sub uc_TeclaFuncionPulsada(sender As Object, e As KeyEventArgs) Handles Me.TeclaFuncionPulsada
        Select Case e.Key
            Case Key.F7
                MyBase.ValidaControlObjetoActual()
                ucPolizaSG_EjecutarAccionAsync(Nothing, Nothing, 7)
            Case Key.F9
                MyBase.ValidaControlObjetoActual()
                ucPolizaSG_EjecutarAccionAsync(Nothing, Nothing, 3)
            Case Key.F11
                MyBase.ValidaControlObjetoActual()
                ucPolizaSG_EjecutarAccionAsync(Nothing, Nothing, 4)
            Case Key.F12
                MyBase.ValidaControlObjetoActual()
                ucPolizaSG_EjecutarAccionAsync(Nothing, Nothing, 6)
            ' Keys reported as Key.System, such as with Alt held, are read from SystemKey, and
            ' only these branches mark the event handled.
            Case Key.System
                Select Case e.SystemKey
                    Case Key.F10
                        MyBase.ValidaControlObjetoActual()
                        ucPolizaSG_EjecutarAccionAsync(Nothing, Nothing, 5)
                        e.Handled = True
                    Case Key.F11
                        MyBase.ValidaControlObjetoActual()
                        ucPolizaSG_EjecutarAccionAsync(Nothing, Nothing, 4)
                        e.Handled = True
                    Case Key.F12
                        MyBase.ValidaControlObjetoActual()
                        ucPolizaSG_EjecutarAccionAsync(Nothing, Nothing, 6)
                        e.Handled = True
                End Select
            ' F8 and a plain F10 are matched but trigger nothing.
            Case Key.F8
            Case Key.F10
        End Select
    End Sub

End Class
