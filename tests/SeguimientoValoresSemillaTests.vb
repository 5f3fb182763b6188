Imports bdGestionSeltefen

' Values that jobs read from the seed, followed from their screens.
<Collection("BD")>
Public Class SeguimientoValoresSemillaTests
    Public Sub New(bd As BaseDatosPrueba)
    End Sub

    ' The supplier invoice reads the VAT rates with .Value (ucFacturaRecibida.EstableceDCPrincipal); a rate without
    ' its number stops the screen from opening, and the first one is a new line's rate.
    <Fact>
    Public Sub Los_tipos_de_IVA_de_la_factura_de_proveedor_se_leen_como_numeros()
        Using bd = gestionseltefenEntities.NuevoContexto()
            Dim ivas = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "PIVA" Order By x.ValorNumerico2 Select x.ValorNumerico1.Value).ToList
            Assert.Equal({21.0, 10, 4, 0}, ivas)
        End Using
    End Sub
End Class
