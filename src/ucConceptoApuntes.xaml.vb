Partial Class ucConceptoApuntes

End Class
