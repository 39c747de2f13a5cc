' Stand-in for the outside library IT2ShareInfo, which can't be had here. It holds only the
' member that GarbeZa uses: the folder of the data-set schemas.
Namespace IT2ShareInfo
    Public Class clsShareInfo
        Public DIR_CHAIN_XSD As String
    End Class
End Namespace
