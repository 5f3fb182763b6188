Imports System.Windows.Markup
Imports bdGestionSeltefen

' {local:Enumeraciones Path=GRUPO}: the enumerations of that group as valor/codigointerno items,
' the code being the part of Codigo after the group prefix ("TIPACC.01" gives "01").
Public Class EnumeracionesExtension
    Inherits MarkupExtension

    Public Property Path As String

    Public Class Elemento
        Public Property valor As String
        Public Property codigointerno As String
    End Class

    Public Sub New()
    End Sub

    Public Sub New(Path As String)
        Me.Path = Path
    End Sub

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        ' In the designer there is no database to read.
        If System.ComponentModel.DesignerProperties.GetIsInDesignMode(New System.Windows.DependencyObject) Then Return New List(Of Elemento)
        Dim bd = gestionseltefenEntities.NuevoContexto(False, False, True, Nothing, True, Nothing)
        Return (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = Path Order By x.Codigo).ToList _
            .Select(Function(x) New Elemento With {.valor = x.Descripcion, .codigointerno = x.Codigo.Substring(x.Codigo.IndexOf("."c) + 1)}).ToList
    End Function

End Class
