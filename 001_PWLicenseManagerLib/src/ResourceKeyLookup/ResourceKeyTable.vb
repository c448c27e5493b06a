' Stand-in for the hidden-string lookup: it holds no table and returns String.Empty for every key.
Namespace ResourceKeyLookup
    Friend NotInheritable Class ResourceKeyTable
        Friend Shared Function GetString(ByVal iKey As Integer) As String
            Return String.Empty
        End Function
    End Class
End Namespace
