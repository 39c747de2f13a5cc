Imports IT2ShareInfo

Module Program
    ''' <summary>
    ''' Opens Form1 with the schema folder set to the program's own folder, where the schema ships.
    ''' </summary>
    Sub Main()
        Dim info As New clsShareInfo
        info.DIR_CHAIN_XSD = AppDomain.CurrentDomain.BaseDirectory
        Application.Run(New Form1(info))
    End Sub
End Module
