''' <summary>
''' Builds the records of an annual brokers' declaration, with one class per record type, each
''' exposing a shared rellenarDatos. Every method creates an empty record, stamps the given
''' trimestre and codigoXML into TRIMESTRE and CLAVE, and fills the other fields. Those values come
''' from an enumeraciones row that is passed in or looked up by Codigo in bd, from agentes,
''' entidades and direcciones rows, or from DatosEstDGS objects, and some fields are fixed
''' constants. Each fill runs inside a Try with an empty Catch, so an exception stops the
''' assignments where it happens and the partly filled record is still returned. No state is shared
''' between the classes, and the calls can be made in any order.
''' </summary>
Public Class MediosPersonales

    ''' <summary>
    ''' Maps one enumeraciones row to a personal-means record. ValorAlfabetico1 gives the medium
    ''' code, and ValorNumerico1 to 4 give the men's count, the men's age, the women's count and the
    ''' women's age. The J columns take fixed values.
    ''' </summary>
    Public Shared Function rellenarDatos(medio As bdGestionSeltefen.enumeraciones, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD1_MEDIOS_PERSONALES

        Dim medioPersonal As New DEC_ANUAL_DE_CORREDORESD_MOD1_MEDIOS_PERSONALES

        ' If any assignment throws, for example when a row value cannot be converted to the
        ' field's type, the later fields keep their defaults and the record is returned anyway.
        Try

            medioPersonal.TRIMESTRE = trimestre
            medioPersonal.CLAVE = codigoXML

            medioPersonal.NCODMEDIO = medio.ValorAlfabetico1
            medioPersonal.NVALPERSONAL_H = medio.ValorNumerico1
            medioPersonal.NVALPERS_EDAD_H = medio.ValorNumerico2
            medioPersonal.NVALPERSONAL_M = medio.ValorNumerico3
            medioPersonal.NVALPERS_EDAD_M = medio.ValorNumerico4
            medioPersonal.NVALPERS_J = 46
            ' The affected columns reuse the same four source values as the total columns, so each
            ' affected count equals its total and every non-affected count below is zero.
            medioPersonal.NVALAFECTO_H = medio.ValorNumerico1
            medioPersonal.NVALAFEC_EDAD_H = medio.ValorNumerico2
            medioPersonal.NVALAFECTO_M = medio.ValorNumerico3
            medioPersonal.NVALAFEC_EDAD_M = medio.ValorNumerico4
            medioPersonal.NVALAFEC_J = 46
            medioPersonal.NVALNOAFECTO_H = 0
            medioPersonal.NVALNOAFEC_EDAD_H = 0
            medioPersonal.NVALNOAFECTO_M = 0
            medioPersonal.NVALNOAFEC_EDAD_M = 0
            medioPersonal.NVALNOAFEC_J = 2

        Catch ex As Exception

        End Try

        Return medioPersonal

    End Function

End Class

Public Class MediosPersonalesAfectados

    ''' <summary>
    ''' ValorNumerico1 fills NVALFP_1H, while ValorNumerico2 and ValorNumerico3 fill NVALFP_2H and
    ''' NVALFP_2M, skipping 1M. All level counters and the remaining FP columns are zero, and both
    ''' BLNDFORMMEDIOS flags are False.
    ''' </summary>
    Public Shared Function rellenarDatos(medioAfectado As bdGestionSeltefen.enumeraciones, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD1_MEDIOS_PERSONALES_AFECTOS

        Dim medioPersonalAfectado As New DEC_ANUAL_DE_CORREDORESD_MOD1_MEDIOS_PERSONALES_AFECTOS

        Try

            medioPersonalAfectado.TRIMESTRE = trimestre
            medioPersonalAfectado.CLAVE = codigoXML

            medioPersonalAfectado.NCODMEDIO = medioAfectado.ValorAlfabetico1
            medioPersonalAfectado.NVALFP_1H = medioAfectado.ValorNumerico1
            medioPersonalAfectado.NVALFP_1M = 0
            medioPersonalAfectado.NVALFP_2H = medioAfectado.ValorNumerico2
            medioPersonalAfectado.NVALFP_2M = medioAfectado.ValorNumerico3
            medioPersonalAfectado.NVALFP_3H = 0
            medioPersonalAfectado.NVALFP_3M = 0
            medioPersonalAfectado.NVALNIVEL1_H = 0
            medioPersonalAfectado.NVALNIVEL1_M = 0
            medioPersonalAfectado.NVALNIVEL2_H = 0
            medioPersonalAfectado.NVALNIVEL2_M = 0
            medioPersonalAfectado.NVALNIVEL3_H = 0
            medioPersonalAfectado.NVALNIVEL3_M = 0
            medioPersonalAfectado.NVALNIVEL4_H = 0
            medioPersonalAfectado.NVALNIVEL4_M = 0
            ' Hours and expense are read from alphabetic columns of the row, so their text is
            ' converted to the field types on assignment. A value that cannot be converted ends
            ' the fill at that point.
            medioPersonalAfectado.NVALHORAS_H = medioAfectado.ValorAlfabetico2
            medioPersonalAfectado.NVALHORAS_M = medioAfectado.ValorAlfabetico3
            medioPersonalAfectado.BLNDFORMMEDIOS1 = False
            medioPersonalAfectado.BLNDFORMMEDIOS2 = False
            medioPersonalAfectado.NVALGASTO = medioAfectado.ValorAlfabetico4

        Catch ex As Exception

        End Try

        Return medioPersonalAfectado

    End Function

End Class

Public Class MediosPersonalesExternos

    ''' <summary>
    ''' Only personaJuridica.Nombre and codigoMedio are copied, and the four affected counts are
    ''' always zero. If personaJuridica is Nothing, reading Nombre throws and only TRIMESTRE and
    ''' CLAVE are set.
    ''' </summary>
    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String,
                                         personaJuridica As bdGestionSeltefen.agentes, codigoMedio As Integer) As DEC_ANUAL_DE_CORREDORESD_MOD1_MEDIOS_PERSONALES_EXTERNOS

        Dim medioPersonalExterno As New DEC_ANUAL_DE_CORREDORESD_MOD1_MEDIOS_PERSONALES_EXTERNOS

        Try

            medioPersonalExterno.TRIMESTRE = trimestre
            medioPersonalExterno.CLAVE = codigoXML

            medioPersonalExterno.SDECCOLABORADOR = personaJuridica.Nombre
            medioPersonalExterno.NCODMEDIO = codigoMedio
            medioPersonalExterno.NVALAFECTO_H = 0
            medioPersonalExterno.NVALAFEC_EDAD_H = 0
            medioPersonalExterno.NVALAFECTO_M = 0
            medioPersonalExterno.NVALAFEC_EDAD_M = 0

        Catch ex As Exception

        End Try


        Return medioPersonalExterno

    End Function

End Class

Public Class Mod02IBAN

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD01_02_IBAN

        Dim iban As New DEC_ANUAL_DE_CORREDORESD_MOD01_02_IBAN

        Try

            ' FirstOrDefault returns Nothing when no CONF.IBANR row exists, and reading
            ' ValorAlfabetico1 then throws. Because this happens before TRIMESTRE and CLAVE are
            ' assigned, the record comes back with no field set.
            Dim valorIBAN As String = bd.enumeraciones.FirstOrDefault(Function(x) x.Codigo = "CONF.IBANR").ValorAlfabetico1

            iban.TRIMESTRE = trimestre
            iban.CLAVE = codigoXML
            ' Splits the stored account string into six consecutive 4-character groups starting at
            ' 0, 4, 8, 12, 16 and 20, so it needs at least 24 characters. With 22 characters,
            ' groups one to five are set (16 + 4 = 20 ≤ 22), and the sixth Substring throws.
            iban.SCUENTAIBAN1 = valorIBAN.Substring(0, 4)
            iban.SCUENTAIBAN2 = valorIBAN.Substring(4, 4)
            iban.SCUENTAIBAN3 = valorIBAN.Substring(8, 4)
            iban.SCUENTAIBAN4 = valorIBAN.Substring(12, 4)
            iban.SCUENTAIBAN5 = valorIBAN.Substring(16, 4)
            iban.SCUENTAIBAN6 = valorIBAN.Substring(20, 4)

        Catch ex As Exception

        End Try


        Return iban

    End Function

End Class

Public Class Mod02Socios

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD02_SOCIO

        Dim socio As New DEC_ANUAL_DE_CORREDORESD_MOD02_SOCIO

        Try

            ' A missing DECCORREDORES.SOCIO row gives Nothing. TRIMESTRE and CLAVE are still set,
            ' then the first read of datosSocio throws.
            Dim datosSocio As bdGestionSeltefen.enumeraciones = bd.enumeraciones.FirstOrDefault(Function(x) x.Codigo = "DECCORREDORES.SOCIO")

            socio.TRIMESTRE = trimestre
            socio.CLAVE = codigoXML
            ' ValorAlfabetico2 holds the partner's CIF and ValorAlfabetico1 the name.
            ' ValorNumerico1 to 4 give document type, gender, participation and activity, and
            ' Fecha1 gives the start date.
            socio.SCODCIFSOCIO = datosSocio.ValorAlfabetico2
            socio.SCODTIPODOCUMENTO = datosSocio.ValorNumerico1
            socio.SDESSOCIO = datosSocio.ValorAlfabetico1
            socio.SCODGEN = datosSocio.ValorNumerico2
            socio.NRATPARTICIPACION = datosSocio.ValorNumerico3
            socio.DFECALTA = datosSocio.Fecha1
            socio.SCODACT = datosSocio.ValorNumerico4

        Catch ex As Exception

        End Try

        Return socio

    End Function

End Class

Public Class Modelo2Declaracion

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, agente As bdGestionSeltefen.agentes, trimestre As String, codigoXML As String) _
        As DEC_ANUAL_DE_CORREDORESD_MOD01_02_DECLARACION

        Dim modelo As New DEC_ANUAL_DE_CORREDORESD_MOD01_02_DECLARACION

        Try
            ' First throws when no entidad matches the agent's CIF or the entity has no direccion,
            ' ending the method before any field is set. Include("municipios") loads the
            ' municipality together with the address so its Nombre and CodigoProvincia can be read
            ' below.
            Dim datosEntidad As bdGestionSeltefen.entidades = bd.entidades.First(Function(x) x.CIF = agente.CIF)
            Dim datosDireccion As bdGestionSeltefen.direcciones = bd.direcciones.Include("municipios").First(Function(x) x.idEntidad = datosEntidad.idEntidad)
            ' These three lookups use FirstOrDefault, so a missing row is Nothing and its first
            ' read throws. For example, without MODELO02_1 the fill stops at SDESDOMINIO after six
            ' fields have been set.
            Dim datosEntidadMercantil As bdGestionSeltefen.enumeraciones = bd.enumeraciones.FirstOrDefault(Function(x) x.Codigo = "DECCORREDORES.MODELO02_1")
            Dim datosRegistroAgentes As bdGestionSeltefen.enumeraciones = bd.enumeraciones.FirstOrDefault(Function(x) x.Codigo = "DECCORREDORES.MODELO02_2")
            Dim datosResponsabilidadCivil As bdGestionSeltefen.enumeraciones = bd.enumeraciones.FirstOrDefault(Function(x) x.Codigo = "DECCORREDORES.MODELO02_3")

            modelo.TRIMESTRE = trimestre
            modelo.CLAVE = codigoXML
            modelo.NCODTIPOAGENTE = 2 'Valor fijo
            modelo.NCODTIPOSEGURO = 1 'Valor fijo
            modelo.SCODMEDCOM = False
            modelo.SCODGEN = 1 'Valor fijo
            modelo.SDESDOMINIO = datosEntidadMercantil.ValorAlfabetico4.ToUpper
            modelo.BLNGRUPO = False
            modelo.SDESRLEGAL = datosEntidadMercantil.ValorAlfabetico3.ToUpper
            modelo.SDESCARGORLEGAL = "DIRECTOR GENERAL"
            modelo.SCODCIF = agente.CIF
            ' Matches with Contains, not equality, so any Codigo containing DATEMP.RAZONSOCIAL
            ' qualifies and the first row the query returns is used. If no row matches, First
            ' throws.
            modelo.SDESENTIDAD = bd.enumeraciones.First(Function(x) x.Codigo.Contains("DATEMP.RAZONSOCIAL")).ValorAlfabeticoLargo.ToUpper
            modelo.SDESCALLE = datosEntidadMercantil.ValorAlfabeticoLargo
            modelo.SDESPOBLACION = datosDireccion.municipios.Nombre
            modelo.SCODPROVINCIA = datosDireccion.municipios.CodigoProvincia
            modelo.SCODPOSTAL = datosDireccion.CodigoPostal
            modelo.NVALTFNO = datosEntidad.Telefono1
            modelo.NVALFAX = "" 'Campo eliminado
            modelo.NVALMOVIL = datosEntidadMercantil.ValorNumerico1
            modelo.SDESEMAIL = datosEntidadMercantil.ValorAlfabetico1
            modelo.SDESGRUPO = "" 'Campo eliminado
            modelo.SDESGRUPODOMICILIO = "" 'Campo eliminado
            modelo.SDESGRUPOPOBLACION = "" 'Campo eliminado
            modelo.SCODGRUPOPROVINCIA = "" 'Campo eliminado
            modelo.SCODGRUPOCODPOSTAL = "" 'Campo eliminado
            modelo.SCODGRUPOCODPAIS = "" 'Campo eliminado
            modelo.NVALGRUPOENT = 0 'Campo eliminado
            modelo.SDESGRUPOCONTROL = "" 'Campo eliminado
            ' This business name comes from the entidades row, while SDESENTIDAD above comes from
            ' an enumeraciones row, so the two fields can differ.
            modelo.SDESENTIDAD1 = datosEntidad.RazonSocial.ToUpper
            modelo.NVALCSOCIAL = datosEntidadMercantil.ValorNumerico2
            ' Policy issuer, amount, limit and dates come from the MODELO02_2 row. The MODELO02_3
            ' row pairs ValorAlfabetico2 with ValorNumerico2 for the insurer, and ValorAlfabetico1
            ' with ValorNumerico1 for the guarantor.
            modelo.SDESENTPOLIZA = datosRegistroAgentes.ValorAlfabetico1
            modelo.NVALCUANTIAPOLIZA = datosRegistroAgentes.ValorNumerico1
            modelo.NVALLIMITEPOLIZA = datosRegistroAgentes.ValorNumerico2
            modelo.DFECINIPOLIZA = datosRegistroAgentes.Fecha1
            modelo.DFECFINPOLIZA = datosRegistroAgentes.Fecha2
            modelo.BLNFCOPCN = False 'Campo eliminado
            modelo.BLNFCOPCS = True 'Campo eliminado
            modelo.BLNFCOINS = True 'Campo eliminado
            modelo.BLNFCOINN = True 'Campo eliminado
            modelo.SDESNFSEGENTIDAD = datosResponsabilidadCivil.ValorAlfabetico2
            modelo.NVALNFASEG = datosResponsabilidadCivil.ValorNumerico2
            modelo.SDESNFAVALENTIDAD = datosResponsabilidadCivil.ValorAlfabetico1
            modelo.NVALNFAVAL = datosResponsabilidadCivil.ValorNumerico1
        Catch ex As Exception

        End Try

        Return modelo

    End Function

End Class

Public Class Sucursal

    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String) As DEC_ANUAL_DE_CORREDORESD_MOD1_SUCURSAL

        Dim sucursal As New DEC_ANUAL_DE_CORREDORESD_MOD1_SUCURSAL

        Try
            ' Takes the first row whose Codigo contains DECCORREDORES.MODELO1.1_SUCURSAL. If none
            ' exists, First throws and even TRIMESTRE and CLAVE stay unset.
            Dim enumSucursal As bdGestionSeltefen.enumeraciones = bd.enumeraciones.First(Function(x) x.Codigo.Contains("DECCORREDORES.MODELO1.1_SUCURSAL"))

            sucursal.TRIMESTRE = trimestre
            sucursal.CLAVE = codigoXML
            sucursal.SDESDOMICILIO = enumSucursal.ValorAlfabetico1
            sucursal.SCODPROVINCIA = enumSucursal.ValorNumerico1
            sucursal.NVALPERSONAL_H = enumSucursal.ValorNumerico2
            sucursal.NVALPERSONAL_M = enumSucursal.ValorNumerico3
            sucursal.NVALAFECTO_H = enumSucursal.ValorNumerico4
            ' The women's affected count and the premiums come from alphabetic columns, while the
            ' other counts come from numeric ones. Both non-affected counts are zero.
            sucursal.NVALAFECTO_M = enumSucursal.ValorAlfabetico3
            sucursal.NVALNOAFECTO_H = 0
            sucursal.NVALNOAFECTO_M = 0
            sucursal.NVALPRIMAS = enumSucursal.ValorAlfabetico2

        Catch ex As Exception

        End Try

        Return sucursal

    End Function

End Class

Public Class VolTotalXEntidadAseguradora

    ''' <summary>
    ''' Combines two statistics objects for one insurer. companiaVT supplies the entity code, total
    ''' premiums, total policy counts and commissions, and companiaNP supplies the new-production
    ''' premiums and counts.
    ''' </summary>
    Public Shared Function rellenarDatos(bd As bdGestionSeltefen.gestionseltefenEntities, trimestre As String, codigoXML As String,
                                         nombreCompania As String, companiaVT As DatosEstDGS, companiaNP As DatosEstDGS) _
                                         As DEC_ANUAL_DE_CORREDORESD_MOD211_VOL_TOTAL_X_ENTIDAD_ASEGURADORA

        Dim volTotalXEntAseg As New DEC_ANUAL_DE_CORREDORESD_MOD211_VOL_TOTAL_X_ENTIDAD_ASEGURADORA

        Try
            volTotalXEntAseg.TRIMESTRE = trimestre
            volTotalXEntAseg.CLAVE = codigoXML
            ' If companiaVT is Nothing, this read throws and only TRIMESTRE and CLAVE are set. If
            ' companiaNP is Nothing, the fill stops at the first new-production field, leaving the
            ' earlier fields set.
            volTotalXEntAseg.SCLAVEENT = companiaVT.CodigoDGS
            volTotalXEntAseg.STIPOACT = 3
            volTotalXEntAseg.SDESDENOMINACION = nombreCompania
            volTotalXEntAseg.NVALPRIMASVT_PF = companiaVT.PrimasDevengadasPF
            volTotalXEntAseg.NVALPRIMASVT_PJ = companiaVT.PrimasDevengadasPJ
            volTotalXEntAseg.NVALPRIMASNP_PF = companiaNP.PrimasDevengadasNuevaProduccionPF
            volTotalXEntAseg.NVALPRIMASNP_PJ = companiaNP.PrimasDevengadasNuevaProduccionPJ
            volTotalXEntAseg.NVALPOLIZASVT_PF = companiaVT.NumeroPolizasPF
            volTotalXEntAseg.NVALPOLIZASVT_PJ = companiaVT.NumeroPolizasPJ
            volTotalXEntAseg.NVALPOLIZASNP_PF = companiaNP.NumeroPolizasNPPF
            volTotalXEntAseg.NVALPOLIZASNP_PJ = companiaNP.NumeroPolizasNPPJ
            ' Both NC policy counts are always zero, and STIPOACT above is fixed at 3 for every
            ' insurer.
            volTotalXEntAseg.NVALPOLIZASNC_PF = 0
            volTotalXEntAseg.NVALPOLIZASNC_PJ = 0
            volTotalXEntAseg.NVALCOMISION_PER = companiaVT.ComisionesCompañiaTotal
            volTotalXEntAseg.NVALCOMISION_ABO = companiaVT.ComisionesAgenteTotal

        Catch ex As Exception

        End Try


        Return volTotalXEntAseg

    End Function

End Class
