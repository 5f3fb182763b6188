' Fills or clears the temporary holder postal code, municipality and province fields on ra, and
' supplies this control's database context and permissions. Each postal-code handler acts only
' while the save button is enabled, then looks up the municipality and province names in
' bd.municipios and calls RefrescaDatosTomadorTMP.
Imports System.Windows
Imports tsWPF
Imports bdGestionSeltefen
Imports ProcesosEIAC_V6
Imports ProcesosEIAC_V5
Imports DevExpress.Pdf

Partial Public Class ucPolizaSG
    Inherits tsUserControl

    Private Sub BeCodigoPostalTomador_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
        If ContenedorAplicacion.btGuardar.IsEnabled Then
            Dim buscador As New dxwMunicipios(bd)
            If buscador.ShowDialog Then
                ' Removes any pending validation error for the field that owns the sender, keyed
                ' as "validando-" plus its field name.
                ErroresValidacion.EliminaError("validando-" & sender.parent.propiedadesTS.nombreCampo)
                ra.CodigoPoblacionTomadorTmp = buscador.CodigoMunicipio
                ra.CodigoPostalTomadorTmp = buscador.CodigoPostal
                ' First throws if no municipality has the chosen code.
                Dim muni = (From x In bd.municipios Where x.CodigoMunicipio = ra.CodigoPoblacionTomadorTmp).First
                ra.PoblacionTomadorTmp = muni.Nombre
                ra.ProvinciaTomadorTmp = muni.provincias.Nombre
                ra.RefrescaDatosTomadorTMP()
            End If
        End If
    End Sub

    Private Sub BtCancelarCodigoPostalTomador_Click(sender As Object, e As RoutedEventArgs)
        If ContenedorAplicacion.btGuardar.IsEnabled Then
            ' Clearing sets the code to Nothing and the text fields to empty strings.
            ra.CodigoPoblacionTomadorTmp = Nothing
            ra.CodigoPostalTomadorTmp = ""
            ra.PoblacionTomadorTmp = ""
            ra.ProvinciaTomadorTmp = ""
            ra.RefrescaDatosTomadorTMP()
        End If
    End Sub

    Private Sub BtAñadirCodigoPostalTomador_Click(sender As Object, e As RoutedEventArgs)
        If ContenedorAplicacion.btGuardar.IsEnabled Then
            Dim nueva As New dxwAgregarNuevoMunicipio()
            If nueva.ShowDialog Then
                ra.CodigoPoblacionTomadorTmp = nueva._CodigoMunicipio
                ra.CodigoPostalTomadorTmp = nueva._CodigoPostal
                ' The new municipality must already be visible in bd, or First throws.
                Dim muni = (From x In bd.municipios Where x.CodigoMunicipio = ra.CodigoPoblacionTomadorTmp).First
                ra.PoblacionTomadorTmp = muni.Nombre
                ra.ProvinciaTomadorTmp = muni.provincias.Nombre
                ra.RefrescaDatosTomadorTMP()
            End If
        End If
    End Sub

    Public Overrides Function ObtieneBD() As Object
        ' Stores the context in bd, which every handler and ObtienePermisos query.
        bd = gestionseltefenEntities.NuevoContexto(True, , , , True, Me)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        Dim permisosUsuario As tsWPF.Permisos = Utilidades.ObtienePermisos(bd, "AP.SEG-GENERALES", Utilidades.dsc.idUsuario)
        ' Deletion is always denied.
        permisosUsuario.Eliminar = False
        ' New records stay allowed only if the user already has that right and the lower-cased
        ' bdga id is one of these three names.
        permisosUsuario.Nuevos = (gestionseltefenEntities.bdga.id.ToLower = "sabado" Or gestionseltefenEntities.bdga.id.ToLower = "desarrollo" Or gestionseltefenEntities.bdga.id.ToLower = "producción") And permisosUsuario.Nuevos
        Return permisosUsuario
    End Function

End Class
