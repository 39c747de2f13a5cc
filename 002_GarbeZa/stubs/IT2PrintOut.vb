' Stand-in for the outside printing library IT2PrintOut, which can't be had here. The report
' printer is a device, so startPrintOut writes to standard output where the sheet would go, the
' report name and the rows of printDs as XML.
Namespace IT2PrintOut
    Public Class clsPrintOutProc
        Public ERR_MSG As String = ""
        Public printDs As DataSet
        Private reportName As String

        Public Sub New(ByVal info As IT2ShareInfo.clsShareInfo)
        End Sub

        Public Function initPrint(ByVal name As String) As Boolean
            reportName = name
            Return True
        End Function

        ' The second argument's meaning is not known from the callers, which pass False; it is ignored.
        Public Sub startPrintOut(ByVal toPrinter As Boolean, ByVal unused As Boolean)
            Console.WriteLine(If(toPrinter, "printer", "preview") & ": " & reportName)
            printDs.WriteXml(Console.Out)
            Console.WriteLine()
        End Sub
    End Class
End Namespace
