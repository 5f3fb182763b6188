' Builds the portfolio-distribution record for a period from a list of per-company figures.
' rellenarDatos sums each figure pair over the whole list, the PF one for natural persons and the
' PJ one for legal persons, reading total or new-production fields as tipoListado selects. It then
' copies the sums into the record beside fixed values. calcularNumeroEntidades turns the list's
' length into the band code stored in NCODNUMENTIDADES. Errors from the sums, the date parse or
' the Short conversion are passed on to the caller.
Imports System.Collections.Generic
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic
Imports System


Public Class DistribucionCartera


    ''' <summary>
    ''' tipoListado 1 takes the total accrued figures. Any other value takes the new-production
    ''' figures, except the external-collaborator sums, which always use the same fields. An empty
    ''' list gives zero sums. A Nothing list fails at the first Sum, and the error is passed on to
    ''' the caller.
    ''' </summary>
    Public Shared Function rellenarDatos(ByVal bd As bdGestionSeltefen.gestionseltefenEntities, ByVal trimestre As String, ByVal codigoXML As String, ByVal listadoCompanias As List(Of DatosEstDGS), ByVal tipoListado As Integer) As DEC_ANUAL_DE_CORREDORESD_MOD211_DISTRIBUCION_CARTERA

        Dim registro As New DEC_ANUAL_DE_CORREDORESD_MOD211_DISTRIBUCION_CARTERA

        Try

            ' Each accumulator starts at zero and is overwritten by exactly one Sum below. Each PJ
            ' variable holds the matching figure for legal persons.
            Dim valorListado As Double = 0
            Dim valorListadoPJ As Double = 0

            Dim valorListadoRedPP As Double = 0
            Dim valorListadoRedPPPJ As Double = 0

            Dim valorListadoRedAux As Double = 0
            Dim valorListadoRedAuxPJ As Double = 0

            Dim valorListadoRedOtros As Double = 0
            Dim valorListadoRedOtrosPJ As Double = 0

            Dim valorListadoCobPre As Double = 0
            Dim valorListadoCobPrePJ As Double = 0

            Dim valorListadoSinCobPre As Double = 0
            Dim valorListadoSinCobPrePJ As Double = 0



            ' Each pair of branches differs only in the field read. With tipoListado 1 and two
            ' companies holding 100 and 250 in PrimasDevengadasPF, the sum is 350. A value such as
            ' 2 or 0 reads the NuevaProduccion field instead.
            If tipoListado <> 1 Then
                valorListado = listadoCompanias.Sum(Function(x) x.PrimasDevengadasNuevaProduccionPF)
            Else
                valorListado = listadoCompanias.Sum(Function(x) x.PrimasDevengadasPF)
            End If

            If tipoListado <> 1 Then
                valorListadoPJ = listadoCompanias.Sum(Function(x) x.PrimasDevengadasNuevaProduccionPJ)
            Else
                valorListadoPJ = listadoCompanias.Sum(Function(x) x.PrimasDevengadasPJ)
            End If

            If tipoListado <> 1 Then
                valorListadoRedPP = listadoCompanias.Sum(Function(x) x.RedPropiaNuevaProduccionPF)
            Else
                valorListadoRedPP = listadoCompanias.Sum(Function(x) x.RedPropiaPF)
            End If

            If tipoListado <> 1 Then
                valorListadoRedPPPJ = listadoCompanias.Sum(Function(x) x.RedPropiaNuevaProduccionPJ)
            Else
                valorListadoRedPPPJ = listadoCompanias.Sum(Function(x) x.RedPropiaPJ)
            End If

            ' Here the choice is made per element inside the lambda rather than around the Sum.
            ' Because tipoListado is the same for every element, the outcome matches the If
            ' blocks: 1 reads ColaboradoresExternosPF, and any other value reads the
            ' NuevaProduccion field.
            valorListadoRedAux = listadoCompanias.Sum(Function(x) If(tipoListado <> 1, x.ColaboradoresExternosNuevaProduccionPF, x.ColaboradoresExternosPF))
            valorListadoRedAuxPJ = listadoCompanias.Sum(Function(x) If(tipoListado <> 1, x.ColaboradoresExternosNuevaProduccionPJ, x.ColaboradoresExternosPJ))

            If tipoListado <> 1 Then
                valorListadoRedOtros = listadoCompanias.Sum(Function(x) x.OtrosCorredoresNuevaProduccionPF)
            Else
                valorListadoRedOtros = listadoCompanias.Sum(Function(x) x.OtrosCorredoresPF)
            End If


            If tipoListado <> 1 Then
                valorListadoRedOtrosPJ = listadoCompanias.Sum(Function(x) x.OtrosCorredoresNuevaProduccionPJ)
            Else
                valorListadoRedOtrosPJ = listadoCompanias.Sum(Function(x) x.OtrosCorredoresPJ)
            End If

            If tipoListado <> 1 Then
                valorListadoCobPre = listadoCompanias.Sum(Function(x) x.CoberturaInmediataNuevaProduccionPF)
            Else
                valorListadoCobPre = listadoCompanias.Sum(Function(x) x.CoberturaInmediataPF)
            End If

            If tipoListado <> 1 Then
                valorListadoCobPrePJ = listadoCompanias.Sum(Function(x) x.CoberturaInmediataNuevaProduccionPJ)
            Else
                valorListadoCobPrePJ = listadoCompanias.Sum(Function(x) x.CoberturaInmediataPJ)
            End If

            If tipoListado <> 1 Then
                valorListadoSinCobPre = listadoCompanias.Sum(Function(x) x.SinCoberturaInmediataNuevaProduccionPF)
            Else
                valorListadoSinCobPre = listadoCompanias.Sum(Function(x) x.SinCoberturaInmediataPF)
            End If

            If tipoListado <> 1 Then
                valorListadoSinCobPrePJ = listadoCompanias.Sum(Function(x) x.SinCoberturaInmediataNuevaProduccionPJ)
            Else
                valorListadoSinCobPrePJ = listadoCompanias.Sum(Function(x) x.SinCoberturaInmediataPJ)
            End If

            registro.TRIMESTRE = CDate(trimestre)
            registro.CLAVE = codigoXML
            ' A tipoListado outside the Short range throws here, and the error is passed on to
            ' the caller.
            registro.NCODDISTRIBUCION = CShort(tipoListado)
            ' Count is read after the sums, so a Nothing list has already failed before this
            ' point. An empty list gives band 1.
            registro.NCODNUMENTIDADES = calcularNumeroEntidades(listadoCompanias.Count)
            registro.NVALPRIMAS_VP_PF = valorListado
            registro.NVALPRIMAS_VP_PJ = valorListadoPJ
            ' These fields take constants rather than list figures, so they are the same for every
            ' tipoListado and every list.
            registro.NVALPRIMAS_VD_PF = 0
            registro.NVALPRIMAS_VD_PJ = 0
            registro.NRATVIDAR_PF = 1
            registro.NRATVIDAR_PJ = 1
            registro.NRATVIDAA_PF = 1
            registro.NRATVIDAA_PJ = 1
            registro.NRATNOVIDA_PF = 1
            registro.NRATNOVIDA_PJ = 1
            registro.NVALREDPROPIA_PF = valorListadoRedPP
            registro.NVALREDPROPIA_PJ = valorListadoRedPPPJ
            registro.NVALREDAUXILIARES_PF = valorListadoRedAux
            registro.NVALREDAUXILIARES_PJ = valorListadoRedAuxPJ
            registro.NVALREDOTROS_PF = valorListadoRedOtros
            registro.NVALREDOTROS_PJ = valorListadoRedOtrosPJ
            registro.NVALPRIMASCOBERTURA_PF = valorListadoCobPre
            registro.NVALPRIMASCOBERTURA_PJ = valorListadoCobPrePJ
            registro.NVALPRIMASSINCOBERTURA_PF = valorListadoSinCobPre
            registro.NVALPRIMASSINCOBERTURA_PJ = valorListadoSinCobPrePJ
            registro.NVALCOMISION = 1
            registro.NVALHONORARIOS_PF = 1
            registro.NVALHONORARIOS_PJ = 1

        Catch ex As Exception
            Throw
        End Try

        Return registro

    End Function


    ''' <summary>
    ''' Maps a company count to a band by the first matching Case: below 4 gives 1, 4 to 6 gives 2,
    ''' 7 to 15 gives 3, and above 15 gives 4. For example, 10 companies pass the first two cases
    ''' and give 3.
    ''' </summary>
    Private Shared Function calcularNumeroEntidades(ByVal numListado As Integer) As Integer
        Dim numEntidades As Integer = 0

        Select Case numListado
            Case Is < 4
                numEntidades = 1
            Case Is < 7
                numEntidades = 2
            Case Is < 16
                numEntidades = 3
            ' Every count not caught above is greater than 15, and negatives already fall into the
            ' first Case. So this Case always takes what remains, and the initial 0 is never
            ' returned.
            Case Is > 15
                numEntidades = 4
        End Select

        Return numEntidades
    End Function

    Private Shared Function comprobarListado()

    End Function


End Class
