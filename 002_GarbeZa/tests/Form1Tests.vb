Imports System.IO
Imports System.Reflection
Imports IT2ShareInfo
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives Form1 as Sub Main joins it, under Xvfb. What the printer stand-in writes is read from
''' standard output, and every dialog the form opens is answered from the test.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Header is the single A record, laid out as label and value pairs; the tests expect company
    ''' code 12 printed as "0012" and customer code 345 as "000345".
    ''' </summary>
    Private Const Header As String = "会社コード,12,出荷日,2026,年,12,月,14,日,取引先さま名,テスト商事,取引先コード,345,納入センター,東京センター,納品方法,集荷"
    ''' <summary>
    ''' The schema is read from the test's base directory, the same folder handed to the form as
    ''' DIR_CHAIN_XSD, so the printed XML is parsed back with the same column layout.
    ''' </summary>
    Private Shared ReadOnly Schema As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CENTER_DELIVERY_DETAILS.xsd")
    Private ReadOnly form As Form1
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own empty temporary
    ''' folder, which Dispose deletes with its contents.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Console output is redirected here, so whatever startPrintOut writes is collected in this
    ''' writer; the assembly attribute turns off parallel runs because Console.SetOut affects the
    ''' whole process.
    ''' </summary>
    Private ReadOnly output As New StringWriter
    Private ReadOnly dialogs As New List(Of String)

    Public Sub New()
        Dim info As New clsShareInfo
        info.DIR_CHAIN_XSD = AppDomain.CurrentDomain.BaseDirectory
        form = New Form1(info)
        form.Show()
        Directory.CreateDirectory(folder)
        Console.SetOut(output)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The earlier writer is not kept, so standard output is reopened with AutoFlush to make
        ' later writes appear at once.
        Console.SetOut(New StreamWriter(Console.OpenStandardOutput()) With {.AutoFlush = True})
        form.Dispose()
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>Runs action; each modal dialog it opens is handed to answer, which must close it.</summary>
    Private Sub WithDialogs(ByVal action As Action, ByVal answer As Action(Of Form))
        ' Tick on a Windows Forms timer runs from the message loop that a modal dialog keeps
        ' pumping, so the answer code runs while action is still blocked inside ShowDialog.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' The answer callback must close the dialog; if it stays open,
                                   ' the next tick finds it again and answers it a second time.
                                   Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal)
                                   If dialog IsNot Nothing Then answer(dialog)
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            ' Disposing in Finally stops the timer even when action throws, so no tick fires
            ' during a later test.
            timer.Dispose()
        End Try
    End Sub

    ''' <summary>Clicks 印刷開始 with the given path; message boxes are read into dialogs and closed.</summary>
    Private Sub PrintStart(ByVal filePath As String)
        form.InFilePath.Text = filePath
        WithDialogs(AddressOf form.Button1.PerformClick,
                    Sub(box)
                        ' The message box's form keeps its text in the non-public field
                        ' msgbox_text, so it is read by reflection and stored as "caption:text",
                        ' the form the expected messages use.
                        dialogs.Add(box.Text & ":" & CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                        box.Close()
                    End Sub)
    End Sub

    Private Function WriteCsv(ByVal ParamArray lines() As String) As String
        Dim csv = Path.Combine(folder, "delivery.csv")
        ' The lines are joined with CRLF and a trailing CRLF is added; theory data that passes a
        ' single string with vbLf inside keeps those bare line feeds.
        File.WriteAllText(csv, String.Join(vbCrLf, lines) & vbCrLf)
        Return csv
    End Function

    ''' <summary>Reads back the rows that the printer stand-in wrote after its first line.</summary>
    Private Function PrintedRows(ByVal firstLine As String) As DataRowCollection
        Dim text = output.ToString()
        ' The output must begin with the mode word and the report name; everything after that line
        ' is the XML that WriteXml produced.
        Assert.StartsWith(firstLine & Environment.NewLine, text)
        Dim ds As New DataSet
        ds.ReadXmlSchema(Schema)
        ' Only the text of the first line is cut off, and the rest is read as XML against the
        ' schema.
        ds.ReadXml(New StringReader(text.Substring(firstLine.Length)))
        Return ds.Tables(0).Rows
    End Function

    Private Shared Function Slips(ByVal first As Integer, ByVal count As Integer) As String
        ' For example, Slips(1, 7) gives "1,2,3,4,5,6,7".
        Return String.Join(",", Enumerable.Range(first, count))
    End Function

    <Fact>
    Public Sub WindowOpensWithPathBoxLinkAndButton()
        Assert.Equal("センター納入明細書パス入力", form.Text)
        Assert.True(form.Visible)
        Assert.True(form.InFilePath.Visible)
        Assert.Equal("参照", form.reference.Text)
        Assert.Equal("印刷開始", form.Button1.Text)
        Assert.True(form.Button1.Enabled)
    End Sub

    <Fact>
    Public Sub ReferenceLinkPutsTheChosenFileInThePathBox()
        Dim csv = WriteCsv(Header)
        ' OnLinkClicked is protected, so it is called by reflection to raise LinkClicked the same
        ' way a real click would.
        Dim onLinkClicked = GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance)
        WithDialogs(Sub() onLinkClicked.Invoke(form.reference, {New LinkLabelLinkClickedEventArgs(form.reference.Links(0))}),
                    Sub(dialog)
                        Dim fields = GetType(FileDialog)
                        ' The file name is typed into the dialog's own combo box and its open
                        ' button is pressed, which closes the dialog with OK and leaves the chosen
                        ' file name for the form to read.
                        CType(fields.GetField("fileNameComboBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form.OpenFileDialog1), ComboBox).Text = csv
                        CType(fields.GetField("openSaveButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form.OpenFileDialog1), Button).PerformClick()
                    End Sub)

        Assert.Equal(csv, form.InFilePath.Text)
    End Sub

    <Fact>
    Public Sub PrintStartSendsTheBuiltRowsToThePrinter()
        ' There are two B records: the first has seven slips and 3 boxes, the second has one slip
        ' and 2 boxes.
        PrintStart(WriteCsv(Header,
                            "店名,本店,店コード,7,個口,3,始荷番,45,部門,5,仕入伝票," & Slips(1, 7),
                            "店名,支店,店コード,8,個口,2,始荷番,46,部門,6,仕入伝票,11"))

        Assert.Empty(dialogs)
        Dim rows = PrintedRows("printer: CENTER_DELIVERY_DETAILS")
        Assert.Equal(3, rows.Count)
        ' Store code 7 is printed as "0007", start number 45 as "000045", and category 5 as "005".
        ' Slips are padded to six digits, and only the first five fit on a row.
        Assert.Equal({"", "0012", "20261214", "テスト商事", "000345", "東京センター", "集荷", "0007", "000045", "005", "本店", "3", "7", "3", "3",
                      "000001", "000002", "000003", "000004", "000005", "1", ""}, rows(0).ItemArray)
        ' Row 1 is a continuation row, marked with F = "9". Its store fields are blank, and it
        ' carries slips 6 and 7.
        Assert.Equal({"9", "", "", "", "", "", "3", "3", "000006", "000007", "", "2"},
                     {rows(1)("CDD_F"), rows(1)("CDD_FINL_DELV_CD"), rows(1)("CDD_START_SHIP_NUM"), rows(1)("CDD_CATEG"), rows(1)("CDD_FINL_DELV_NAME"), rows(1)("CDD_BOX_QUANT"),
                      rows(1)("CDD_BOX_QUANT_PAGE"), rows(1)("CDD_BOX_QUANT_ALL"), rows(1)("CDD_TRADE_NUMBER1"), rows(1)("CDD_TRADE_NUMBER2"), rows(1)("CDD_TRADE_NUMBER3"), rows(1)("CDD_COUNT_ROW")})
        ' For the second store, both box totals are 3 + 2 = 5, and the row counter keeps running
        ' to 3.
        Assert.Equal({"", "0008", "支店", "1", "5", "5", "000011", "3"},
                     {rows(2)("CDD_F"), rows(2)("CDD_FINL_DELV_CD"), rows(2)("CDD_FINL_DELV_NAME"), rows(2)("CDD_TRADE_COUNT"), rows(2)("CDD_BOX_QUANT_PAGE"), rows(2)("CDD_BOX_QUANT_ALL"),
                      rows(2)("CDD_TRADE_NUMBER1"), rows(2)("CDD_COUNT_ROW")})
        ' The button must be enabled again once the run finishes.
        Assert.True(form.Button1.Enabled)
    End Sub

    <Fact>
    Public Sub ARunAfterAStoppedRunStartsItsBoxTotalsFromZero()
        ' This first run stops with a type error at the second B record, after the first record's
        ' 3 boxes have already been read.
        PrintStart(WriteCsv(Header,
                            "店名,本店,店コード,7,個口,3,始荷番,45,部門,5,仕入伝票,1",
                            "店名,支店,店コード,X8,個口,2,始荷番,46,部門,6,仕入伝票,11"))
        PrintStart(WriteCsv(Header, "店名,本店,店コード,7,個口,3,始荷番,45,部門,5,仕入伝票,1"))

        Assert.Equal({"型エラー:【店コード】は数値で入力してください。"}, dialogs)
        Dim row = PrintedRows("printer: CENTER_DELIVERY_DETAILS")(0)
        ' A total of 6 here would mean the stopped run's 3 boxes had carried over into this run.
        Assert.Equal({"3", "3"}, {row("CDD_BOX_QUANT_PAGE"), row("CDD_BOX_QUANT_ALL")})
    End Sub

    <Theory>
    <InlineData("", Nothing, "入力ファイルパスエラー:ファイルパスが入力されていません。")>
    <InlineData("missing.csv", Nothing, "ファイル存在エラー:指定したファイルは存在しません。")>
    <InlineData("", Header & vbLf & Header, "Aレコードエラー:Aレコードは１つのファイルに対して１つです。")>
    <InlineData("", "会社コード,12,出荷日", "Aレコード必須項目数エラー:1行目：Aレコードの入力項目数が足りません")>
    <InlineData("", Header & vbLf & "店名,本店,店コード,X7,個口,3,始荷番,45,部門,5,仕入伝票,1", "型エラー:【店コード】は数値で入力してください。")>
    <InlineData("", Header & vbLf & "店名,本店,店コード,7,個口,3,始荷番,45,部門,5,仕入伝票,1234567", "桁数エラー:2行目：【仕入伝票No.】は６桁以内で入力してください。")>
    <InlineData("", "店名,本店,店コード,7,個口,3,始荷番,45,部門,5,仕入伝票,1" & vbLf & Header, "Bレコード形式エラー:Bレコードの形式が正しくありません。")>
    <InlineData("", Header & vbLf & vbLf & " , ," & vbLf & "x,1", "CSVファイル形式エラー:4行目：CSVファイルの形式が正しくありません。" & vbCrLf & "各行の開始は、【会社コード】または【店名】のいずれかでなければいけません。")>
    Public Sub BadInputShowsItsMessageAndPrintsNothing(ByVal filePath As String, ByVal csv As String, ByVal message As String)
        ' When csv is Nothing, filePath is used as given; an empty string tests the missing-path
        ' message.
        If csv IsNot Nothing Then filePath = WriteCsv(csv)
        ' The file name is placed inside the fresh temporary folder, so it cannot exist.
        If filePath = "missing.csv" Then filePath = Path.Combine(folder, filePath)

        PrintStart(filePath)

        Assert.Equal({message}, dialogs)
        ' For every bad input, nothing at all is written to the printer output.
        Assert.Equal("", output.ToString())
        Assert.True(form.Button1.Enabled)
    End Sub

    <Fact>
    Public Sub OutPintWithType0ShowsThePreview()
        Dim ds As New DataSet
        ds.ReadXmlSchema(Schema)
        Dim row = ds.Tables(0).NewRow()
        row("CDD_FINL_DELV_NAME") = "本店"
        ds.Tables(0).Rows.Add(row)

        ' Type 0 is expected to produce the "preview" line instead of "printer".
        form.outPrint(ds, 0)

        Assert.Equal("本店", PrintedRows("preview: CENTER_DELIVERY_DETAILS")(0)("CDD_FINL_DELV_NAME"))
    End Sub

    <Fact>
    Public Sub Csv2StrAryJoinsQuotedFields()
        Dim fields() As String = Nothing

        ' A quoted field keeps its comma, and a quoted pair with nothing inside becomes an empty
        ' field.
        Assert.True(form.CSV2StrAry("店名,""本,店"","""",7", fields))
        Assert.Equal({"店名", "本,店", "", "7"}, fields)
        Assert.True(form.CSV2StrAry("a,b,,c", fields))
        Assert.Equal({"a", "b", "", "c"}, fields)
        ' An unclosed quote makes the call return False and leaves a single element in fields.
        Assert.False(form.CSV2StrAry("a,""b,c", fields))
        Assert.Single(fields)
    End Sub

    <Fact>
    Public Sub SlipsGoFiveARowWithContinuationsMarked9()
        PrintStart(WriteCsv(Header,
                            "店名,本店,店コード,7,個口,3,始荷番,45,部門,5,仕入伝票," & Slips(1, 12),
                            "店名,支店,店コード,8,個口,2,始荷番,46,部門,6,仕入伝票," & Slips(21, 10) & ",,99",
                            "店名,別店,店コード,9,個口,1,始荷番,47,部門,7,仕入伝票," & Slips(31, 5)))

        Dim rows = PrintedRows("printer: CENTER_DELIVERY_DETAILS").Cast(Of DataRow)()
        ' Twelve slips take three rows (5, 5 and 2), where the two later rows are marked "9"; ten
        ' slips take two rows.
        Assert.Equal({"", "9", "9", "", "9", ""}, rows.Select(Function(r) r("CDD_F")))
        ' The test expects a trade count of 10 for the second store, so the empty field and the 99
        ' after the ten slips are not counted.
        Assert.Equal({"12", "", "", "10", "", "5"}, rows.Select(Function(r) r("CDD_TRADE_COUNT")))
        Assert.Equal({"000001", "000006", "000011", "000021", "000026", "000031"}, rows.Select(Function(r) r("CDD_TRADE_NUMBER1")))
        Assert.Equal({"000005", "000010", "", "000025", "000030", "000035"}, rows.Select(Function(r) r("CDD_TRADE_NUMBER5")))
        Assert.Equal({"1", "2", "3", "4", "5", "6"}, rows.Select(Function(r) r("CDD_COUNT_ROW")))
    End Sub

    <Fact>
    Public Sub A26thRowStartsANewPage()
        PrintStart(WriteCsv(Header,
                            "店名,本店,店コード,7,個口,3,始荷番,45,部門,5,仕入伝票," & Slips(1, 120),
                            "店名,支店,店コード,8,個口,2,始荷番,46,部門,6,仕入伝票," & Slips(201, 10)))

        Dim rows = PrintedRows("printer: CENTER_DELIVERY_DETAILS")
        ' 120 slips fill 24 rows and the next 10 slips fill 2 more, which makes 26 rows.
        Assert.Equal(26, rows.Count)
        ' Row index 23 is the last continuation row of the first store, and it is still on the
        ' first page.
        Assert.Equal({"9", "3", "3", ""}, {rows(23)("CDD_F"), rows(23)("CDD_BOX_QUANT_PAGE"), rows(23)("CDD_BOX_QUANT_ALL"), rows(23)("CDD_TEWNTYFIVE_F")})
        Assert.Equal({"25", "0008", "5", "5", ""}, {rows(24)("CDD_COUNT_ROW"), rows(24)("CDD_FINL_DELV_CD"), rows(24)("CDD_BOX_QUANT_PAGE"), rows(24)("CDD_BOX_QUANT_ALL"), rows(24)("CDD_TEWNTYFIVE_F")})
        ' The 26th row starts a new page: the page box total restarts at 0, the overall total
        ' stays at 5, and CDD_TEWNTYFIVE_F is set to "1".
        Assert.Equal({"26", "9", "0008", "000046", "006", "0", "5", "1"},
                     {rows(25)("CDD_COUNT_ROW"), rows(25)("CDD_F"), rows(25)("CDD_FINL_DELV_CD"), rows(25)("CDD_START_SHIP_NUM"), rows(25)("CDD_CATEG"),
                      rows(25)("CDD_BOX_QUANT_PAGE"), rows(25)("CDD_BOX_QUANT_ALL"), rows(25)("CDD_TEWNTYFIVE_F")})
    End Sub
End Class
