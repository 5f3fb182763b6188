' Edits one company record (the companias entity) inside the shared tsUserControl framework, which
' calls the overrides below. ObtieneBD must run before the other overrides, because they all read
' the context it stores in bd; ObtienePermisos must run before the EstadoCambiado handler, which
' reads per. EstableceDCPrincipal loads or creates the record and binds it and its child
' collections to the form. After a save, accounting accounts are created for every open fiscal
' year. The ValidarControl handler checks IBANs, postal codes, phones and emails, turning any
' thrown exception into a critical validation error.
Imports System.Data.Entity
Imports tsl5.DevExpress.Docs
Imports tsl5.Bancos
Imports DevExpress.Xpf.Ribbon
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports System.Runtime.CompilerServices
Imports DevExpress.Utils
Imports DevExpress.Xpf.LayoutControl
Imports tsl5.DevExpress
Imports System.Windows.Controls
Imports tsWPF
Imports tsWPF.Comun
Imports tsl5.Extensiones
Imports bdGestionSeltefen
Imports System.Linq.Dynamic

Public Class ucCompania
    Inherits tsUserControl

    ''' <summary>
    ''' The one context used by every query, by the municipality dialog and by account creation, so
    ''' all changes go through the same unit of work.
    ''' </summary>
    Private bd As gestionseltefenEntities
    ''' <summary>
    ''' Nothing means a new company should be created; it is set to the saved id after each save.
    ''' </summary>
    Friend _idCompania As Integer?
    ''' <summary>
    ''' The company entity bound as DataContext; the postal-code handlers write its temporary
    ''' postal-code and municipality fields.
    ''' </summary>
    Private ra As companias
    Private per As tsWPF.Permisos

    Public Sub New(Optional idCompania As Integer? = Nothing)
        InitializeComponent()
        _idCompania = idCompania
    End Sub
    ''' <summary>
    ''' Key of the current record, e.g. id 42 gives "Compañia.42"; when not new it casts
    ''' DataContext, so a companias must already be bound.
    ''' </summary>
    Public Overrides ReadOnly Property idRegistroAplicacionActual As String
        Get
            If Estado = EstadosAplicacion.Nuevo Then
                Return "Compañia.Nuevo"
            Else
                With CType(DataContext, companias)
                    Return "Compañia." & .idCompania.ToString
                End With
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property DescripcionRegistro As String
        Get
            Return "Compania"
        End Get
    End Property

    Public Overrides ReadOnly Property NombreTablaBase As String
        Get
            Return "companias"
        End Get
    End Property

    Public Overrides Sub EstableceDataContextSecundarios(Optional Background As Boolean = False)
        Dim municipios As List(Of municipios) = (From x As municipios In bd.municipios.OrderBy(Function(x) x.Nombre)).Include("provincias").ToList
        Me.cbRamo.ItemsSource = (From x As ramos In bd.ramos.OrderBy(Function(x) x.Descripcion)).ToList
        Me.cbRamoexc.ItemsSource = (From x As ramos In bd.ramos.OrderBy(Function(x) x.Descripcion)).ToList
        ' Job titles and departments are both read from enumeraciones, filtered by the group code
        ' of their enumeration group.
        Me.cbCargo.ItemsSource = (From x As enumeraciones In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "CARGOS").ToList
        Me.cbDepartamento.ItemsSource = (From x As enumeraciones In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "DEPART").ToList
        ' A contact person's department is chosen from the same departments.
        Me.cbDepartamentoPersona.ItemsSource = Me.cbDepartamento.ItemsSource
        ' The liquidation-method choices are built from the values of
        ' companias.FormaLiquidacionEnum.
        Me.cbFormaLiquidacion.ItemsSource = tsl5.DescripcionValor.EnumADescripcionValor(GetType(companias.FormaLiquidacionEnum), Nothing)


    End Sub

    ''' <summary>
    ''' Only opens the add-municipality dialog while the container's save button is enabled, then
    ''' copies the chosen municipality and postal code into the record.
    ''' </summary>
    Private Sub BtAñadirCodigoPostal_Click(sender As Object, e As RoutedEventArgs)
        If ContenedorAplicacion.btGuardar.IsEnabled Then
            Dim dxwMunicipio As New dxwAgregarNuevoMunicipio("")
            If dxwMunicipio.ShowDialog Then
                Me.ra.CodigoPoblacionTmp = dxwMunicipio._CodigoMunicipio
                Me.ra.CodigoPostalTmp = dxwMunicipio._CodigoPostal
            End If
        End If
    End Sub

    ''' <summary>
    ''' The search dialog gets the shared context and an empty postal code, so it starts unfiltered;
    ''' cancelling leaves the record unchanged.
    ''' </summary>
    Private Sub BeCodigoPostal_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
        Dim dxwMunicipio As New dxwMunicipios(bd, "")
        If dxwMunicipio.ShowDialog Then
            Me.ra.CodigoPoblacionTmp = dxwMunicipio.CodigoMunicipio
            Me.ra.CodigoPostalTmp = dxwMunicipio.CodigoPostal
        End If
    End Sub

    Private Sub BtCancelarCodigoPostal_Click(sender As Object, e As RoutedEventArgs)
        Me.ra.CodigoPostalTmp = ""
    End Sub

    Public Overrides Sub EstableceTitulo()
        If Estado = EstadosAplicacion.Nuevo Then
            CType(Me.docpanel, DocumentPanel).Caption = "Compañía Nueva"
        Else
            ' Reads ra.Codigo, so EstableceDCPrincipal must have set ra before this runs.
            CType(Me.docpanel, DocumentPanel).Caption = "Compañía " & Me.ra.Codigo
        End If
    End Sub

    Public Overrides Sub Cargado()

    End Sub

    ''' <summary>
    ''' The local Estado hides the base property; the caller receives the state through the return
    ''' value.
    ''' </summary>
    Public Overrides Function EstableceDCPrincipal(Optional Background As Boolean = False, Optional FuerzaNuevo As Boolean = False, Optional Refrescar As Boolean = False) As EstadosAplicacion
        Dim Estado As EstadosAplicacion
        ' A new company starts with suffix "999" and today's date as its registration date.
        If FuerzaNuevo OrElse _idCompania Is Nothing Then
            ra = New companias
            ra.Sufijo = "999"
            ra.FechaAlta = Today
            Estado = EstadosAplicacion.Nuevo
        Else
            ' Copied into a local so the query compares against a plain value; First throws if no
            ' row has this id.
            Dim idCompania As Integer? = _idCompania
            ra = bd.companias.First(Function(x) x.idCompania = idCompania)
            Estado = EstadosAplicacion.Existente
        End If

        DataContext = ra
        ' The grids are bound straight to the entity's navigation collections, so rows edited
        ' there belong to ra and are tracked by the same context.
        Me.gcPersonasDeContacto.ItemsSource = ra.personasdecontactocompanias
        Me.gcComisiones.ItemsSource = ra.comisionescompanias
        Me.gcExcepciones.ItemsSource = ra.excepcionesciasramos
        Me.gcComisionesLinea.ItemsSource = ra.comisionlineacompania
        Me.gcDepartamentosCompania.ItemsSource = ra.departamentoscontactocompanias
        ' Gives a company without an address an empty address object, so the address fields have
        ' something to bind to.
        If ra.direcciones Is Nothing Then
            ra.direcciones = New direcciones
        End If
        Return Estado
    End Function

    Public Overrides Function ObtieneBD() As Object
        ' Each call creates a new context and replaces bd, so entities from an earlier context are
        ' no longer tracked by bd.
        bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return bd
    End Function

    Public Overrides Function ObtienePermisos() As tsWPF.Permisos
        ' Permissions are read for the form key "AP.COMPANIAS" and the current user.
        per = Utilidades.ObtienePermisos(bd, "AP.COMPANIAS", Utilidades.dsc.idUsuario)
        Return per
    End Function

    Private Sub ucCompania_EstadoCambiado(EstadoAnterior As Comun.EstadosAplicacion, EstadoNuevo As Comun.EstadosAplicacion) Handles Me.EstadoCambiado
        Select Case EstadoNuevo
            Case EstadosAplicacion.Existente
                ' Without the Otros permission an existing company becomes read-only, except the
                ' user and password fields and the contacts grid.
                If Not per.Otros Then
                    Dim camposExcepcionados As New List(Of tsLayoutItem)
                    camposExcepcionados.Add(Me.liUsuario)
                    camposExcepcionados.Add(Me.liContraseña)
                    Me.EstableceSoloLectura(True)
                    Me.EstableceSoloLectura(camposExcepcionados, False)
                    tsUserControl.EstableceSoloLectura(gcPersonasDeContacto, False)
                End If
        End Select
    End Sub

    Private Sub ucCompania_DespuesGuardar(sender As Object, e As ItemClickEventArgs, OpcionGuardado As Integer) Handles Me.DespuesGuardar
        With CType(DataContext, companias)
            ' Storing the saved id means a later reload finds this record instead of creating a
            ' new one.
            _idCompania = .idCompania
            ' Accounts are created only when Codigo is given and has no character outside 0-9.
            If .Codigo <> "" AndAlso Not .Codigo.Any(Function(ch As Char) ch < "0"c OrElse ch > "9"c) Then
                ' Four accounts are created in each fiscal year with no closing date, each number
                ' being a fixed prefix plus the code, e.g. code "123" gives 4190123, 4400123,
                ' 7050123 and 7540123.
                Dim ejercicios = (From x As ejercicioscontables In bd.ejercicioscontables Where x.FechaCierre Is Nothing).ToList
                For Each ejercicio As ejercicioscontables In ejercicios
                    bdGestionSeltefen.cuentas.CreaCuenta(bd, ejercicio.idEjercicio, "4190" & .Codigo, "Cuenta " & .Nombre, "")
                    bdGestionSeltefen.cuentas.CreaCuenta(bd, ejercicio.idEjercicio, "4400" & .Codigo, "Rbos. " & .Nombre, "")
                    bdGestionSeltefen.cuentas.CreaCuenta(bd, ejercicio.idEjercicio, "7050" & .Codigo, "Comisiones " & .Nombre, "")
                    bdGestionSeltefen.cuentas.CreaCuenta(bd, ejercicio.idEjercicio, "7540" & .Codigo, .Nombre & " Comisiones", "")
                Next
            End If
        End With
    End Sub

    Private Sub ucCompania_ValidarControl(sender As Object, e As ValidationEventArgs, ByRef ErrorValidacion As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles Me.ValidarControl

        ' Late-bound access to the editor's parent; when it carries no PropiedadesTS no field
        ' check runs.
        Dim p As PropiedadesTS = sender.parent.propiedadests

        Try
            If p IsNot Nothing Then
                ' Drops the error left by an earlier check of this field, so a corrected value
                ' clears it; the catch below adds it back under the same key.
                Me.ErroresValidacion.EliminaError("validando-" & p.NombreCampo)
                ' Field names are matched in lower case, so the case of NombreCampo does not
                ' matter.
                Select Case p.NombreCampo.ToLower
                    Case "ibanliquidacion", "ibancobros1", "ibancobros2", "ibancobros3", "ibancobros4"
                        ' Empty IBANs are accepted; only a value that was entered is checked.
                        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" Then
                            If Not tsl5.Bancos.Genericas.IBANCorrecto(e.Value.ToString) Then
                                Throw New Exception("IBAN Incorrecto")
                            End If
                        End If
                    Case "codigopostaltmp"
                        ' Runs only for a non-empty value that differs from the stored postal
                        ' code, so confirming the current value does not open dialogs again.
                        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" AndAlso e.Value.ToString <> Me.ra.CodigoPostalTmp Then
                            'Nuevo elemento
                            Dim codigopostal As String = e.Value.ToString
                            ' Only the length is checked here; a 4-digit value such as "2800" is
                            ' rejected.
                            If codigopostal.Length <> 5 Then
                                Throw New PKICOAS.TSException("El código postal no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_CONTRARIO_INCORRECTO", Nothing)
                            End If
                            ' The first two digits must be a known province code, e.g. "28001" is
                            ' checked against "28".
                            Dim codprov As String = codigopostal.Substring(0, 2)
                            If Not Me.bd.provincias.Any(Function(x) x.CodigoProvincia = codprov) Then
                                Throw New Exception("El código postal no es correcto")
                            Else
                                ' The number of postal-code rows decides: none asks the user to
                                ' add one, exactly one takes its municipality, several let the
                                ' user choose.
                                Select Case Me.bd.codigospostales.Count(Function(x) x.CodigoPostal = codigopostal)
                                    Case 0
                                        Dim dxwCodigoPostal As New dxwAgregarNuevoCodigoPostal(codigopostal)
                                        If dxwCodigoPostal.ShowDialog Then
                                            ' Reads back through bd the row the dialog is expected
                                            ' to have added; First throws if it is not found.
                                            Dim mun As codigospostales = bd.codigospostales.First(Function(x) x.CodigoPostal = codigopostal)
                                            ra.CodigoPoblacionTmp = mun.CodigoMunicipio
                                        Else
                                            Throw New PKICOAS.TSException("El código postal no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_CONTRARIO_INCORRECTO", Nothing)
                                        End If
                                    Case 1
                                        Dim mun As codigospostales = bd.codigospostales.First(Function(x) x.CodigoPostal = codigopostal)
                                        ra.CodigoPoblacionTmp = mun.CodigoMunicipio
                                    Case Else
                                        Dim dxwMunicipio As New dxwMunicipios(bd, codigopostal)
                                        If dxwMunicipio.ShowDialog Then
                                            ra.CodigoPoblacionTmp = dxwMunicipio.CodigoMunicipio
                                        Else
                                            Throw New PKICOAS.TSException("El código postal no es correcto", "ERROR_SIMPLE.CODIGOPOSTAL_CONTRARIO_INCORRECTO", Nothing)
                                        End If
                                End Select
                            End If
                        End If
                    Case "telefono1", "telefono2"
                        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" Then
                            If Not e.Value.ToString.EsNumeroTelefonoEspañolValido Then
                                Throw New Exception("El teléfono es incorrecto")
                            End If
                        End If
                    Case "email"
                        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" Then
                            If Not e.Value.ToString.EsEmailValido Then
                                Throw New Exception("El email es incorrecto")
                            End If
                        End If
                    Case "emailliquidacion"
                        If e.Value IsNot Nothing AndAlso e.Value.ToString <> "" Then
                            If Not e.Value.ToString.EsEmailValido Then
                                Throw New Exception("El email de liquidación es incorrecto")
                            End If
                        End If
                End Select

            End If
        Catch ex As Exception
            ' Any exception, including the plain ones above, becomes a critical error keyed
            ' "validando-" plus the field name, and marks the value invalid.
            Dim claveError As String = "validando-"
            If p IsNot Nothing Then claveError += p.NombreCampo
            ErrorValidacion = New tsWPF.ErrorValidacion(claveError, sender, ex.Message, ex, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            e.IsValid = False
        End Try

    End Sub


End Class
