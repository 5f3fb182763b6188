' Builds a list of id/description pairs from the members of `EnumTiposFicheros`, suitable for
' binding to selection lists.
Imports System
Imports System.Collections.Generic

Namespace Enumeraciones
Public Class TipoFichero
    Public Property id() As Integer
    Public Property Descripcion() As String


End Class

Friend Class Utilidades
    Friend Shared Function ListadoTipoFicheros() As List(Of TipoFichero)
        Dim Xp As New List(Of TipoFichero)
        ' `Enum.GetValues` returns members ordered by value. Each member's id is its numeric
        ' value, and its description is its name with underscores replaced by spaces, so "A_B"
        ' becomes "A B".
        For Each t In System.Enum.GetValues(GetType(EnumTiposFicheros))
            Xp.Add(New TipoFichero() With {.id = t, .Descripcion = t.ToString().Replace("_", " ")})
        Next
        Return Xp
    End Function

End Class

End Namespace
