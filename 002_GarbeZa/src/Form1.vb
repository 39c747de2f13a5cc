' Reads a comma-separated file named in InFilePath and checks it: one 会社コード header line, then any
' number of 店名 store lines. The checked values become rows of a DataSet whose table layout is
' loaded from an XSD file under Info.DIR_CHAIN_XSD. Button1_Click drives the run: it opens the
' file, splits each line through CSV2StrAry, and keeps the header values in fields so every later
' row can copy them. It then breaks each store's purchase slip numbers into rows of five and
' numbers the rows so that pages of page_row rows can be marked. A failed check shows a message
' and jumps to endpro, so nothing is printed; only a file read to its end reaches outPrint, which
' hands the DataSet to the print class. reference_LinkClicked fills InFilePath from a file dialog.
Imports IT2ShareInfo
Imports System.IO


''' <summary>
''' Form holding the file path box, the browse link and the run button; the header, store and total
''' fields below are refilled by each run of Button1_Click.
''' </summary>
Public Class Form1

    '定数宣言
    Private Const DBLQUOT As String = """"
    Private Const SGLQUOT As String = "'"
    ''' <summary>
    ''' Field separator, used both to split a line and to put back the commas inside a quoted field.
    ''' </summary>
    Private Const COMMA As String = ","


    ''' <summary>
    ''' Shared settings set only by the constructor; they supply the schema directory and are passed
    ''' on to the print class.
    ''' </summary>
    Private Info As clsShareInfo

    ''' <summary>
    ''' Header values, held from here down to ship_system, are set once per file from the 会社コード line
    ''' and copied into every row; the codes and date parts are kept zero padded after they pass
    ''' their checks.
    ''' </summary>
    Private buyer_code As String '会社コード
    Private shipdate_year As String '出荷日　年
    Private shipdate_month As String ' 月
    Private shipdate_date As String ' 日
    Private seller_name As String ' 取引先さま名
    Private seller_code As String '取引先コード
    Private dirct_delv_name As String '納入センター
    Private ship_system As String '納品方法
    Private finl_delv_name As String '店名
    Private finl_delv_code As String '店コード
    ''' <summary>
    ''' Box count text of the current store line, written only on that store's first row and added
    ''' as a number to both box totals.
    ''' </summary>
    Private box_quant As String '個口
    ''' <summary>
    ''' Box total for the current page: each store's count is added when its line is read, and the
    ''' total is reset after the row that ends a page. A row therefore carries the sum of the stores
    ''' begun on its page up to and including its own.
    ''' </summary>
    Private box_quant_page As Integer = 0 '個口
    ''' <summary>
    ''' Box total for the whole file. It is cleared when a run starts and after the file has been
    ''' read.
    ''' </summary>
    Private box_quant_all As Integer = 0 '個口合計
    ''' <summary>
    ''' Start number and department of the current store line, stored padded to six and three digits
    ''' after they pass their checks.
    ''' </summary>
    Private startship_num As String ' 始荷番
    Private categ As String  '部門
    ''' <summary>
    ''' Slots for the up to five purchase slip numbers of the row being built; they are cleared
    ''' before each store's last row so that unused slots print empty.
    ''' </summary>
    Private trade_num1 As String '仕入伝票
    Private trade_num2 As String
    Private trade_num3 As String
    Private trade_num4 As String
    Private trade_num5 As String

    ''' <summary>
    ''' Rows on one printed page. Button1_Click starts a new page after every page_row rows.
    ''' </summary>
    Private page_row As Integer = 25 ' 1ページ最大行数


    ''' <summary>
    ''' Reader for the input file, opened by each run with the system default encoding and closed in
    ''' the Finally block whatever the outcome.
    ''' </summary>
    Private hReader As StreamReader

    ''' <summary>
    ''' Stores the shared info object, which is set nowhere else, so the form needs this constructor
    ''' for the schema path and printing to work.
    ''' </summary>
    Public Sub New(ByRef paraInfo As clsShareInfo)
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '共有情報設定
        Info = paraInfo

    End Sub

    ''' <summary>
    ''' DataSet rebuilt by each run from the schema file; its first table receives one row per
    ''' printed line.
    ''' </summary>
    Dim ds As DataSet

    '定数定義
    Private Const c_XSD_FILE As String = "CENTER_DELIVERY_DETAILS.xsd"

    ''' <summary>
    ''' Reads, checks and converts the whole file in one pass and prints only when every line
    ''' passed. Each failure shows a message and jumps to endpro, so a partly built DataSet is never
    ''' printed.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Field arrays filled ByRef by CSV2StrAry: strStr for unrecognised lines, strStrB for
        ' store lines, strStrA for the header.
        Dim strStr() As String
        Dim strStrB() As String
        Dim strStrA() As String
        ' Type of the last accepted record, "A" or "B"; it starts as Nothing on each click, so a
        ' store line that comes before the header is rejected.
        Dim strLineType As String
        Dim strCheck As String
        Dim sInput As String  'DEFAULT CPU(SJIS)
        Dim CountA As Integer
        Dim NewRow As DataRow
        Dim i As Integer
        Dim j As Integer

        Dim x As Integer


        ' Empty path is reported apart from a missing file so the user sees which problem it is.
        If InFilePath.Text = "" Then
            MsgBox("ファイルパスが入力されていません。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "入力ファイルパスエラー")
            Exit Sub
        End If

        '指定されたTXTファイル存在チェック
        If System.IO.File.Exists(InFilePath.Text) = False Then
            MsgBox("指定したファイルは存在しません。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "ファイル存在エラー")
            Exit Sub
        End If

        Try
            ' If opening fails, the method returns here, before the Try whose Finally would close
            ' hReader.
            hReader = New System.IO.StreamReader(InFilePath.Text, System.Text.Encoding.Default)
        Catch hExcept As Exception
            MsgBox("入力ファイルの読み込みに失敗しました。" + vbCrLf + hExcept.Message + vbCrLf + "このファイルを閉じてください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "ファイル読込エラー")
            Exit Sub
        End Try

        Try
            ' iRow is the 1-based line number shown in messages; blank and skipped lines also
            ' advance it so it matches the file.
            Dim iRow As Integer
            ' CountB is the number of output rows made so far, counting the one being built; the
            ' page marks and page total depend on it.
            Dim CountB As Integer
            ' CountC is the number of full five-number rows that come before a store's last row.
            Dim CountC As Integer
            ' TradeCount is the number of slip numbers found on the current store line.
            Dim TradeCount As Double
            'カーソルを砂時計にする
            iRow = 1
            CountA = 0
            CountB = 0
            ' A run stopped by an error leaves its sums behind, so each run starts from zero.
            box_quant_page = 0
            box_quant_all = 0
            ' The cursor and button are restored in the Finally block, and that also happens after
            ' GoTo endpro, because leaving a Try by GoTo runs its Finally.
            Me.Cursor = Cursors.WaitCursor
            '印刷ボタンを使用不可
            Button1.Enabled = False

            'データセット作成
            ds = New DataSet
            'データセットスキーマ読込
            ds.ReadXmlSchema(IO.Path.Combine(Info.DIR_CHAIN_XSD, c_XSD_FILE))

            ' Peek returns -1 at end of file, so the loop reads every line, including a last line
            ' without a line break.
            Do While hReader.Peek >= 0
                sInput = hReader.ReadLine()
                ' Blank lines are skipped and only advance the line number.
                If sInput = "" Then
                    iRow = iRow + 1
                    Continue Do
                End If

                ' The header is recognised by its first five characters; the length test keeps
                ' Substring from throwing on shorter lines.
                If sInput.Length > 4 AndAlso sInput.Substring(0, 5) = "会社コード" Then
                    ' CountA counts header lines; a second header ends the run with the else
                    ' message below.
                    If CountA < 1 Then
                        CSV2StrAry(sInput, strStrA)
                        ' Values are read from indices 1, 3, 5, 7, 10, 12, 14 and 16, so 17 fields
                        ' is the least that can be read. When CSV2StrAry fails on an unclosed
                        ' quote it leaves a one-element array, which also stops here.
                        If strStrA.Length < 17 Then
                            MsgBox(iRow & "行目：Aレコードの入力項目数が足りません", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "Aレコード必須項目数エラー")
                            GoTo endpro
                        End If
                        buyer_code = strStrA(1) '会社コード
                        shipdate_year = strStrA(3) '出荷日　年
                        shipdate_month = strStrA(5) ' 月
                        shipdate_date = strStrA(7) ' 日
                        seller_name = strStrA(10) ' 取引先さま名
                        seller_code = strStrA(12) '取引先コード
                        dirct_delv_name = strStrA(14) '納入センター
                        ship_system = strStrA(16) '納品方法

                        'ヘッダーチェック
                        '必須項目に未入力がないか
                        If buyer_code = "" Then
                            MsgBox(iRow & "行目：【会社コード】を入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "必須項目未入力エラー")
                            GoTo endpro
                        End If
                        If shipdate_year = "" Then
                            MsgBox(iRow & "行目：出荷日の【年】を入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "必須項目未入力エラー")
                            GoTo endpro
                        End If
                        If shipdate_month = "" Then
                            MsgBox(iRow & "行目：出荷日の【月】を入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "必須項目未入力エラー")
                            GoTo endpro
                        End If
                        If shipdate_date = "" Then
                            MsgBox(iRow & "行目：出荷日の【日】を入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "必須項目未入力エラー")
                            GoTo endpro
                        End If
                        If seller_name = "" Then
                            MsgBox(iRow & "行目：【取引先さま名】を入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "必須項目未入力エラー")
                            GoTo endpro
                        End If
                        If seller_code = "" Then
                            MsgBox(iRow & "行目：【取引先コード】を入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "必須項目未入力エラー")
                            GoTo endpro
                        End If
                        If dirct_delv_name = "" Then
                            MsgBox(iRow & "行目：【納入センター】を入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "必須項目未入力エラー")
                            GoTo endpro
                        End If
                        If ship_system = "" Then
                            MsgBox(iRow & "行目：【納品方法】を入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "必須項目未入力エラー")
                            GoTo endpro

                        End If

                        ''未入力チェックここまで

                        '型チェック
                        If IsNumeric(buyer_code) = False Then
                            MsgBox("【会社コード】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                            GoTo endpro
                        End If
                        If IsNumeric(shipdate_year) = False Then
                            MsgBox("出荷日の【年】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                            GoTo endpro
                        End If
                        If IsNumeric(shipdate_month) = False Then
                            MsgBox("出荷日の【月】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                            GoTo endpro
                        End If
                        If IsNumeric(shipdate_date) = False Then
                            MsgBox("出荷日の【日】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                            GoTo endpro
                        End If
                        If IsNumeric(seller_code) = False Then
                            MsgBox("【取引先コード】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                            GoTo endpro
                        End If

                        'チャック終了部分ここまで

                        '桁数チェック
                        If buyer_code.Length > 4 Then
                            MsgBox(iRow & "行目：【会社コード】は４桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                            GoTo endpro
                        End If
                        If shipdate_year.Length > 4 Then
                            MsgBox(iRow & "行目：出荷日の【年】は４桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                            GoTo endpro
                        End If
                        If shipdate_month.Length > 2 Then
                            MsgBox(iRow & "行目：出荷日の【月】は２桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                            GoTo endpro
                        End If
                        If shipdate_date.Length > 2 Then
                            MsgBox(iRow & "行目：出荷日の【日】は２桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                            GoTo endpro
                        End If

                        If seller_code.Length > 6 Then
                            MsgBox(iRow & "行目：【取引先コード】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                            GoTo endpro
                        End If
                        ' 納品方法 must be exactly one of the two words; the value is not trimmed, so
                        ' surrounding spaces fail the test.
                        If ship_system <> "集荷" And ship_system <> "持込" Then
                            MsgBox(iRow & "行目：【納品方法】は「集荷」または「持込」のいずれかを選択(入力)してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                            GoTo endpro
                        End If

                        ' Padding happens only after every check passed; for example a code of
                        ' "12" becomes "0012" and a month of "3" becomes "03". IsNumeric accepts a
                        ' value with a fraction, which CInt rounds to a whole number before it is
                        ' padded.
                        buyer_code = Format(CInt(buyer_code), "0000")
                        shipdate_year = Format(CInt(shipdate_year), "0000")
                        shipdate_month = Format(CInt(shipdate_month), "00")
                        shipdate_date = Format(CInt(shipdate_date), "00")

                        seller_code = Format(CInt(seller_code), "000000")


                    Else
                        MsgBox("Aレコードは１つのファイルに対して１つです。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "Aレコードエラー")
                        GoTo endpro
                    End If
                    ' The type is set to "A" only once the header has passed all checks, which is
                    ' what later store lines test for.
                    strLineType = "A"
                    CountA = CountA + 1
                ElseIf sInput.Length > 1 AndAlso sInput.Substring(0, 2) = "店名" Then
                    ' The store line is counted before any check; an all-blank store line undoes
                    ' this below so CountB stays equal to the rows made.
                    CountB = CountB + 1
                    ' A store line is accepted only right after the header or after another store
                    ' line.
                    If strLineType = "A" Or strLineType = "B" Then
                        CSV2StrAry(sInput, strStrB)
                        ' Store values are read from indices 1, 3, 5, 7 and 9, and slip numbers
                        ' start at index 11, so 11 fields is the least that can be read; index 10
                        ' is not read.
                        If strStrB.Length < 11 Then
                            MsgBox("Bレコードの入力項目数が足りません", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "Bレコード必須項目数エラー")
                            GoTo endpro

                        End If

                        finl_delv_name = strStrB(1) '店名
                        finl_delv_code = strStrB(3) '店コード
                        box_quant = strStrB(5) '個口
                        startship_num = strStrB(7) ' 始荷番
                        categ = strStrB(9)  '部門

                        'ヘッダーチェック
                        '必須項目に未入力がないか
                        If finl_delv_name & finl_delv_code & box_quant & startship_num & categ = "" Then
                            CountB = CountB - 1
                            iRow = iRow + 1
                            Continue Do
                        End If
                        If finl_delv_name = "" Then
                            MsgBox(iRow & "行目：【店名】を入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "必須項目未入力エラー")
                            GoTo endpro
                        End If
                        If finl_delv_code = "" Then
                            MsgBox(iRow & "行目：【店コード】を入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "必須項目未入力エラー")
                            GoTo endpro
                        End If
                        If box_quant = "" Then
                            MsgBox(iRow & "行目：【個口】を入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "必須項目未入力エラー")
                            GoTo endpro
                        End If
                        If startship_num = "" Then
                            MsgBox(iRow & "行目：【始荷番(ｼｰｹﾝｽNo.)】を入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "必須項目未入力エラー")
                            GoTo endpro
                        End If
                        If categ = "" Then
                            MsgBox(iRow & "行目：【部門】を入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "必須項目未入力エラー")
                            GoTo endpro
                        End If
                        ' Only the store code, box count, start number and department must be
                        ' numeric; the store name is only checked for being present.
                        If IsNumeric(finl_delv_code) = False Then
                            MsgBox("【店コード】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                            GoTo endpro
                        End If
                        If IsNumeric(box_quant) = False Then
                            MsgBox("【個口】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                            GoTo endpro
                        End If
                        If IsNumeric(startship_num) = False Then
                            MsgBox("【始荷番(ｼｰｹﾝｽNo.)】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                            GoTo endpro
                        End If
                        If IsNumeric(categ) = False Then
                            MsgBox("【部門】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                            GoTo endpro
                        End If

                        '桁数チェック
                        If finl_delv_code.Length > 4 Then
                            MsgBox(iRow & "行目：【店コード】は４桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                            GoTo endpro
                        End If
                        ' The box count may have at most three characters, which for a whole
                        ' number means at most 999.
                        If box_quant.Length > 3 Then
                            MsgBox(iRow & "行目：【個口は】は「999」以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "入力範囲エラー")
                            GoTo endpro
                        End If
                        If startship_num.Length > 6 Then
                            MsgBox(iRow & "行目：【始荷番(ｼｰｹﾝｽNo.)】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                            GoTo endpro
                        End If
                        If categ.Length > 3 Then
                            MsgBox(iRow & "行目：【部門】は３桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                            GoTo endpro
                        End If

                        ' Store values are padded the same way as the header, for example a
                        ' department of "7" becomes "007".
                        finl_delv_code = Format(CInt(finl_delv_code), "0000")
                        startship_num = Format(CInt(startship_num), "000000")
                        categ = Format(CInt(categ), "000")

                        ' TradeCount counts the fields from index 11 up to the first empty one, so
                        ' numbers after a gap are ignored. For example, with fields 11 to 17
                        ' filled and field 18 empty, it counts 7.
                        TradeCount = 0 '5行Loop用カウンター

                        For j = 11 To strStrB.Length - 1
                            If strStrB(j) = String.Empty Then
                                Exit For
                            End If
                            TradeCount = TradeCount + 1
                        Next

                        ' Box counts are added before the slip count is checked; if that check
                        ' fails the run ends, so the totals are never used. Each row of this store
                        ' later carries the totals as they stand with this store included.
                        box_quant_page = box_quant_page + CDbl(box_quant)
                        box_quant_all = box_quant_all + CDbl(box_quant)

                        If TradeCount = 0 Then
                            MsgBox("【仕入伝票No.】は店名ごとに必ず1つ以上入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "必須項目未入力エラー")
                            GoTo endpro
                        End If

                        '仕入伝票が5の倍数かどうかのチェック
                        If TradeCount Mod 5 = 0 Then
                            CountC = Fix(TradeCount / 5) - 1
                        Else
                            CountC = Fix(TradeCount / 5)
                        End If

                        x = 1 'ループカウンター初期化
                        '仕入伝票が5の倍数なのか？
                        For x = 1 To CountC
                            trade_num1 = strStrB(10 + (x * 5) - 4)  '仕入伝票No.読込み
                            trade_num2 = strStrB(10 + (x * 5) - 3)
                            trade_num3 = strStrB(10 + (x * 5) - 2)
                            trade_num4 = strStrB(10 + (x * 5) - 1)
                            trade_num5 = strStrB(10 + (x * 5) - 0)

                            NewRow = ds.Tables(0).NewRow '新しいデータテーブル行作成
                            ' CDD_F is empty on a store's first row and "9" on each of its
                            ' continuation rows.
                            If x <> 1 Then  'F欄を設定
                                NewRow("CDD_F") = "9"
                            Else  'F欄を設定
                                NewRow("CDD_F") = ""
                            End If

                            NewRow("CDD_BUYER_CD") = buyer_code
                            NewRow("CDD_SHIP_DATE") = shipdate_year + shipdate_month + shipdate_date
                            NewRow("CDD_SELLER_NAME") = seller_name
                            NewRow("CDD_SELLER_CD") = seller_code
                            NewRow("CDD_DIRCT_DELV_NAME") = dirct_delv_name
                            NewRow("CDD_SHIP_SYSTEM") = ship_system
                            ' Store code, start number and department appear on a store's first
                            ' row, and again on a continuation row that opens a new page. For
                            ' example, with page_row 25 and a store on rows 24 to 27, row 26 is
                            ' built while CountB is still 25, so it repeats them; rows 25 and 27
                            ' leave them empty.
                            If x = 1 Or CountB Mod page_row = 0 Then
                                NewRow("CDD_FINL_DELV_CD") = finl_delv_code
                                NewRow("CDD_START_SHIP_NUM") = startship_num
                                NewRow("CDD_CATEG") = categ
                            Else
                                NewRow("CDD_FINL_DELV_CD") = ""
                                NewRow("CDD_START_SHIP_NUM") = ""
                                NewRow("CDD_CATEG") = ""

                            End If
                            ' Name, box count and slip count appear only on the first row.
                            ' Continuation rows raise CountB here because the first row was
                            ' already counted when the line was read.
                            If x = 1 Then
                                NewRow("CDD_FINL_DELV_NAME") = finl_delv_name
                                NewRow("CDD_BOX_QUANT") = box_quant
                                NewRow("CDD_TRADE_COUNT") = CStr(TradeCount)
                            Else
                                NewRow("CDD_FINL_DELV_NAME") = ""
                                NewRow("CDD_BOX_QUANT") = ""
                                NewRow("CDD_TRADE_COUNT") = ""
                                CountB = CountB + 1
                            End If
                            NewRow("CDD_COUNT_ROW") = CountB
                            NewRow("CDD_BOX_QUANT_PAGE") = box_quant_page
                            NewRow("CDD_BOX_QUANT_ALL") = box_quant_all
                            ' After the row that ends a page (CountB 25, 50, …), the page total
                            ' starts again from zero. The row just built keeps the old total, and
                            ' a store that runs over the break counts only toward the earlier
                            ' page.
                            If CountB Mod page_row = 0 Then
                                box_quant_page = 0
                            End If

                            ' Slip numbers are checked after the row's other columns are set but
                            ' before the row is added, so a bad number ends the run without adding
                            ' that row.
                            If trade_num1.Length > 6 Then
                                MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                GoTo endpro
                            End If
                            If trade_num2.Length > 6 Then
                                MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                GoTo endpro
                            End If
                            If trade_num3.Length > 6 Then
                                MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                GoTo endpro
                            End If
                            If trade_num4.Length > 6 Then
                                MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                GoTo endpro
                            End If
                            If trade_num5.Length > 6 Then
                                MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                GoTo endpro
                            End If
                            If IsNumeric(trade_num1) = False Then
                                MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                GoTo endpro
                            End If
                            If IsNumeric(trade_num2) = False Then
                                MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                GoTo endpro
                            End If
                            If IsNumeric(trade_num3) = False Then
                                MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                GoTo endpro
                            End If
                            If IsNumeric(trade_num4) = False Then
                                MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                GoTo endpro
                            End If
                            If IsNumeric(trade_num5) = False Then
                                MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                GoTo endpro
                            End If

                            ' Each slip number is padded to six digits, for example "345" becomes
                            ' "000345".
                            trade_num1 = Format(CInt(trade_num1), "000000")
                            trade_num2 = Format(CInt(trade_num2), "000000")
                            trade_num3 = Format(CInt(trade_num3), "000000")
                            trade_num4 = Format(CInt(trade_num4), "000000")
                            trade_num5 = Format(CInt(trade_num5), "000000")

                            NewRow("CDD_TRADE_NUMBER1") = trade_num1
                            NewRow("CDD_TRADE_NUMBER2") = trade_num2
                            NewRow("CDD_TRADE_NUMBER3") = trade_num3
                            NewRow("CDD_TRADE_NUMBER4") = trade_num4
                            NewRow("CDD_TRADE_NUMBER5") = trade_num5
                            NewRow("CDD_COUNT_ROW") = CountB
                            ' CDD_TEWNTYFIVE_F marks the first row of every page after the first;
                            ' with page_row 25 these are rows 26, 51, 76 and so on.
                            If CountB Mod page_row = 1 And CountB <> 1 Then
                                NewRow("CDD_TEWNTYFIVE_F") = "1"
                            Else
                                NewRow("CDD_TEWNTYFIVE_F") = ""
                            End If

                            '作成した行をデータテーブルに追加
                            ds.Tables(0).Rows.Add(NewRow)

                        Next
                        ' Cleared so that slots the last row does not fill come out empty, rather
                        ' than repeating numbers left over from the loop's last full row.
                        trade_num1 = ""
                        trade_num2 = ""
                        trade_num3 = ""
                        trade_num4 = ""
                        trade_num5 = ""
                        '最後に残った仕入伝票を設定
                        Select Case (TradeCount Mod 5)
                            Case 1
                                trade_num1 = strStrB(10 + (CountC * 5) + 1)
                                If trade_num1.Length > 6 Then
                                    MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                    GoTo endpro
                                End If
                                If IsNumeric(trade_num1) = False Then
                                    MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                    GoTo endpro
                                End If
                                trade_num1 = Format(CInt(trade_num1), "000000")
                            Case 2
                                trade_num1 = strStrB(10 + (CountC * 5) + 1)
                                trade_num2 = strStrB(10 + (CountC * 5) + 2)
                                If trade_num1.Length > 6 Then
                                    MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                    GoTo endpro
                                End If
                                If trade_num2.Length > 6 Then
                                    MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                    GoTo endpro
                                End If
                                If IsNumeric(trade_num1) = False Then
                                    MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                    GoTo endpro
                                End If
                                If IsNumeric(trade_num2) = False Then
                                    MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                    GoTo endpro
                                End If
                                trade_num1 = Format(CInt(trade_num1), "000000")
                                trade_num2 = Format(CInt(trade_num2), "000000")
                            Case 3
                                trade_num1 = strStrB(10 + (CountC * 5) + 1)
                                trade_num2 = strStrB(10 + (CountC * 5) + 2)
                                trade_num3 = strStrB(10 + (CountC * 5) + 3)
                                If trade_num1.Length > 6 Then
                                    MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                    GoTo endpro
                                End If
                                If trade_num2.Length > 6 Then
                                    MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                    GoTo endpro
                                End If
                                If trade_num3.Length > 6 Then
                                    MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                    GoTo endpro
                                End If
                                If IsNumeric(trade_num1) = False Then
                                    MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                    GoTo endpro
                                End If
                                If IsNumeric(trade_num2) = False Then
                                    MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                    GoTo endpro
                                End If
                                If IsNumeric(trade_num3) = False Then
                                    MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                    GoTo endpro
                                End If
                                trade_num1 = Format(CInt(trade_num1), "000000")
                                trade_num2 = Format(CInt(trade_num2), "000000")
                                trade_num3 = Format(CInt(trade_num3), "000000")

                            Case 4
                                trade_num1 = strStrB(10 + (CountC * 5) + 1)
                                trade_num2 = strStrB(10 + (CountC * 5) + 2)
                                trade_num3 = strStrB(10 + (CountC * 5) + 3)
                                trade_num4 = strStrB(10 + (CountC * 5) + 4)
                                If trade_num1.Length > 6 Then
                                    MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                    GoTo endpro
                                End If
                                If trade_num2.Length > 6 Then
                                    MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                    GoTo endpro
                                End If
                                If trade_num3.Length > 6 Then
                                    MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                    GoTo endpro
                                End If
                                If trade_num4.Length > 6 Then
                                    MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                    GoTo endpro
                                End If
                                If IsNumeric(trade_num1) = False Then
                                    MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                    GoTo endpro
                                End If
                                If IsNumeric(trade_num2) = False Then
                                    MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                    GoTo endpro
                                End If
                                If IsNumeric(trade_num3) = False Then
                                    MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                    GoTo endpro
                                End If
                                If IsNumeric(trade_num4) = False Then
                                    MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                    GoTo endpro
                                End If
                                trade_num1 = Format(CInt(trade_num1), "000000")
                                trade_num2 = Format(CInt(trade_num2), "000000")
                                trade_num3 = Format(CInt(trade_num3), "000000")
                                trade_num4 = Format(CInt(trade_num4), "000000")
                            Case 0
                                trade_num1 = strStrB(10 + (CountC * 5) + 1)
                                trade_num2 = strStrB(10 + (CountC * 5) + 2)
                                trade_num3 = strStrB(10 + (CountC * 5) + 3)
                                trade_num4 = strStrB(10 + (CountC * 5) + 4)
                                trade_num5 = strStrB(10 + (CountC * 5) + 5)
                                If trade_num1.Length > 6 Then
                                    MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                    GoTo endpro
                                End If
                                If trade_num2.Length > 6 Then
                                    MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                    GoTo endpro
                                End If
                                If trade_num3.Length > 6 Then
                                    MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                    GoTo endpro
                                End If
                                If trade_num4.Length > 6 Then
                                    MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                    GoTo endpro
                                End If
                                If trade_num5.Length > 6 Then
                                    MsgBox(iRow & "行目：【仕入伝票No.】は６桁以内で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "桁数エラー")
                                    GoTo endpro
                                End If
                                If IsNumeric(trade_num1) = False Then
                                    MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                    GoTo endpro
                                End If
                                If IsNumeric(trade_num2) = False Then
                                    MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                    GoTo endpro
                                End If
                                If IsNumeric(trade_num3) = False Then
                                    MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                    GoTo endpro
                                End If
                                If IsNumeric(trade_num4) = False Then
                                    MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                    GoTo endpro
                                End If
                                If IsNumeric(trade_num5) = False Then
                                    MsgBox("【仕入伝票No.】は数値で入力してください。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "型エラー")
                                    GoTo endpro
                                End If
                                trade_num1 = Format(CInt(trade_num1), "000000")
                                trade_num2 = Format(CInt(trade_num2), "000000")
                                trade_num3 = Format(CInt(trade_num3), "000000")
                                trade_num4 = Format(CInt(trade_num4), "000000")
                                trade_num5 = Format(CInt(trade_num5), "000000")
                        End Select

                        ' The store's last row, or its only one, is built like the loop's rows;
                        ' CountC <> 0 means earlier rows exist, so this one is a continuation.
                        NewRow = ds.Tables(0).NewRow '新しいデータテーブル行作成

                        If CountC <> 0 Then  'F欄を設定
                            NewRow("CDD_F") = "9"
                        Else  'F欄を設定
                            NewRow("CDD_F") = ""
                        End If
                        NewRow("CDD_BUYER_CD") = buyer_code
                        NewRow("CDD_SHIP_DATE") = shipdate_year + shipdate_month + shipdate_date
                        NewRow("CDD_SELLER_NAME") = seller_name
                        NewRow("CDD_SELLER_CD") = seller_code
                        NewRow("CDD_DIRCT_DELV_NAME") = dirct_delv_name
                        NewRow("CDD_SHIP_SYSTEM") = ship_system
                        ' Same test as in the loop above. It runs before CountB is raised for this
                        ' row, so a multiple of page_row means the previous row ended a page and
                        ' this row starts a new one.
                        If CountC = 0 Or CountB Mod page_row = 0 Then
                            NewRow("CDD_FINL_DELV_CD") = finl_delv_code
                            NewRow("CDD_START_SHIP_NUM") = startship_num
                            NewRow("CDD_CATEG") = categ
                        Else
                            NewRow("CDD_FINL_DELV_CD") = ""
                            NewRow("CDD_START_SHIP_NUM") = ""
                            NewRow("CDD_CATEG") = ""
                        End If
                        ' CountC = 0 means this is the store's first row: it gets the name, box
                        ' count and slip count, and CountB was already raised for it when the line
                        ' was read.
                        If CountC = 0 Then
                            NewRow("CDD_FINL_DELV_NAME") = finl_delv_name
                            NewRow("CDD_BOX_QUANT") = box_quant
                            NewRow("CDD_TRADE_COUNT") = CStr(TradeCount)
                        Else
                            NewRow("CDD_FINL_DELV_NAME") = ""
                            NewRow("CDD_BOX_QUANT") = ""
                            NewRow("CDD_TRADE_COUNT") = ""
                            CountB = CountB + 1
                        End If
                        NewRow("CDD_BOX_QUANT_PAGE") = box_quant_page
                        NewRow("CDD_BOX_QUANT_ALL") = box_quant_all
                        ' The same page-end reset as in the loop, applied after this row has taken
                        ' the page total.
                        If CountB Mod page_row = 0 Then
                            box_quant_page = 0
                        End If

                        NewRow("CDD_TRADE_NUMBER1") = trade_num1
                        NewRow("CDD_TRADE_NUMBER2") = trade_num2
                        NewRow("CDD_TRADE_NUMBER3") = trade_num3
                        NewRow("CDD_TRADE_NUMBER4") = trade_num4
                        NewRow("CDD_TRADE_NUMBER5") = trade_num5
                        NewRow("CDD_COUNT_ROW") = CountB
                        ' The same first-row-of-page mark as in the loop, tested on this row's
                        ' final count.
                        If CountB Mod page_row = 1 And CountB <> 1 Then
                            NewRow("CDD_TEWNTYFIVE_F") = "1"
                        Else
                            NewRow("CDD_TEWNTYFIVE_F") = ""
                        End If

                        '作成した行をデータテーブルに追加
                        ds.Tables(0).Rows.Add(NewRow)

                    Else
                        MsgBox("Bレコードの形式が正しくありません。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "Bレコード形式エラー")
                        GoTo endpro
                    End If


                    ' Marks that a store line was accepted, so the next store line is allowed; a
                    ' skipped all-blank store line leaves the type as it was.
                    strLineType = "B"
                Else

                    ' A line that is neither a header nor a store line is allowed only if all its
                    ' fields are blank, such as ",,,,". strCheck collects the fields and is not
                    ' reset between lines.
                    CSV2StrAry(sInput, strStr)
                    For i = 0 To strStr.Length - 1
                        strCheck = strCheck & strStr(i)
                    Next

                    ' Trim lets fields holding only spaces count as blank.
                    If Trim(strCheck) <> "" Then
                        MsgBox(iRow & "行目：CSVファイルの形式が正しくありません。" + vbCrLf + "各行の開始は、【会社コード】または【店名】のいずれかでなければいけません。", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "CSVファイル形式エラー")
                        GoTo endpro
                    End If

                End If


                ' The line counter advances only after a line was fully handled; failures above
                ' jump away before this.
                iRow = iRow + 1


            Loop


            'ファイルの読込終了
            '印刷前に累計のデータをクリア
            box_quant_page = 0
            box_quant_all = 0

            ' Passing 1 starts output to the printer, as opposed to 0 for the preview branch in
            ' outPrint.
            outPrint(ds, 1)


            ' Jumps past the Try to endpro; the Finally block runs on the way out.
            GoTo endpro

        Catch exp As Exception

            ' Covers exceptions the checks do not catch, for example a schema path that fails to
            ' load or a column name the schema table lacks. The stack trace is shown along with
            ' the message.
            MsgBox("メイン処理エラー" & vbCrLf & exp.Message + vbCrLf + exp.StackTrace, MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, Me.Text)

            GoTo endpro

        Finally

            ' The reader is closed here on every path out of the Try, including errors and GoTo
            ' endpro.
            hReader.Close()
            '印刷ボタンを使用可能に
            Button1.Enabled = True
            'カーソルをﾃﾞﾌｫﾙﾄに戻す
            Me.Cursor = Cursors.Default

        End Try
' Target of every check that fails and of the normal end; it is reached only after the Finally
' block has run.
endpro:

    End Sub

    ''' <summary>
    ''' Splits one line on commas into rtnStr, joining quoted fields that contain commas. It returns
    ''' False only when a quoted field is never closed; Button1_Click ignores the result and relies
    ''' on its own field count checks.
    ''' </summary>
    Friend Function CSV2StrAry(ByVal strLine As String, ByRef rtnStr() As String) As Boolean
        Dim myAl As New ArrayList
        Dim aStr As String
        Dim myquoFlg As Boolean = False
        Dim myAl1 As New ArrayList
        Dim i As Integer
        Dim oneStr As String

        ' When the function returns False, the caller is left with this one-element array, whose
        ' only element is Nothing.
        ReDim rtnStr(0)
        '至急
        If strLine.IndexOf(DBLQUOT & COMMA) > 0 Or strLine.IndexOf(COMMA & DBLQUOT) > 0 Then

            myAl.AddRange(strLine.Split(COMMA))
            If myAl.Count = 0 Then
                Return False
            End If

            For i = 0 To (myAl.Count - 1)
                aStr = myAl.Item(i)
                ' Inside a quoted field, pieces are joined until one ends with a quote. The commas
                ' removed by Split are put back, so "1,234" stays 1,234.
                If myquoFlg = True Then
                    If Strings.Right(aStr, 1) = DBLQUOT Then
                        oneStr = oneStr & COMMA & Mid(aStr, 1, aStr.Length - 1)
                        myquoFlg = False
                        myAl1.Add(oneStr)
                    Else
                        oneStr = oneStr & COMMA & aStr
                    End If
                Else
                    ' A piece that starts with a quote opens a quoted field. If it also ends with
                    ' a quote it is a whole field, with "" giving an empty string; otherwise the
                    ' following pieces are joined onto it.
                    If Strings.Left(aStr, 1) = DBLQUOT Then

                        oneStr = Mid(aStr, 2)
                        If Strings.Right(oneStr, 1) = DBLQUOT Then
                            If oneStr.Length = 1 Then
                                oneStr = ""
                            Else
                                oneStr = Strings.Left(oneStr, oneStr.Length - 1)
                            End If
                            myAl1.Add(oneStr)
                        Else
                            myquoFlg = True
                        End If
                    Else
                        myAl1.Add(aStr)
                    End If
                End If
            Next
            ' A quoted field still open at the end of the line makes the function return False,
            ' without replacing rtnStr.
            If myquoFlg = True Then
                Return False
            End If
            ' ToArray with the String type gives a String array, which the caller indexes
            ' directly.
            rtnStr = myAl1.ToArray(GetType(String))
        Else
            ' Without quotes, every comma splits, so empty fields such as in a,,b are kept and
            ' counted.
            rtnStr = strLine.Split(COMMA)
        End If

        Return True
    End Function


    ''' <summary>
    ''' Opens the file dialog from the browse link, starting from the path already typed when that
    ''' path is usable, and copies the chosen file into InFilePath.
    ''' </summary>
    Private Sub reference_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles reference.LinkClicked
        If InFilePath.Text <> String.Empty Then
            ' The typed path is offered only when its directory exists and it names a file;
            ' GetFileName returns an empty string for a path that ends with a separator.
            If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(InFilePath.Text)) Then
                If System.IO.Path.GetFileName(InFilePath.Text) = "" Then
                    OpenFileDialog1.FileName = String.Empty
                Else
                    OpenFileDialog1.FileName = InFilePath.Text
                End If
            Else
                OpenFileDialog1.FileName = String.Empty
            End If
        End If
        ' The dialog's result is not checked; InFilePath is updated whenever FileName is not empty
        ' afterwards.
        OpenFileDialog1.ShowDialog()
        If OpenFileDialog1.FileName <> String.Empty Then
            InFilePath.Text = OpenFileDialog1.FileName
        End If
    End Sub

    ''' <summary>
    ''' Sends a finished DataSet to the print class; intType picks the first argument passed to
    ''' startPrintOut.
    ''' </summary>
    Public Overridable Sub outPrint(ByRef Pds As DataSet, ByVal intType As Integer)
        Try
            ' The print class is given the same shared info object as this form.
            Dim myPrintClass As New IT2PrintOut.clsPrintOutProc(Info)


            ' The report name matches the schema file's base name. When initPrint fails, its
            ' ERR_MSG is shown and nothing is printed.
            If myPrintClass.initPrint("CENTER_DELIVERY_DETAILS") = False Then
                MsgBox("印刷処理に失敗しました" & vbCrLf & myPrintClass.ERR_MSG)
                Exit Sub
            End If

            ' The DataSet is handed over before printing starts, so the print class works on the
            ' rows Button1_Click built.
            myPrintClass.printDs = Pds

            'プレビュー用

            Select Case intType
                ' 0 passes False and 1 passes True as the first argument; any other value starts
                ' no output at all.
                Case 0 'プレビュー
                    myPrintClass.startPrintOut(False, False)
                Case 1  'プリンタ印刷
                    myPrintClass.startPrintOut(True, False)
            End Select

        Catch myex As Exception
            ' Errors are shown here and not rethrown, so Button1_Click goes on to its normal end
            ' after a failed print.
            MsgBox("印刷処理に失敗しました" & vbCrLf & myex.Message + vbCrLf + myex.StackTrace, MsgBoxStyle.ApplicationModal + MsgBoxStyle.Information, Me.Text)
        End Try

    End Sub
End Class
