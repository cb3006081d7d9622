' Converts a card or bank statement, exported as CSV or Excel, into an OFX file saved beside the
' source file. At startup the form reads ten account numbers for each of five statement formats
' from a management workbook. Choosing a format in ComboBox1 lists that format's numbers in
' ListBox1. Button1 then reads the chosen file through Excel automation into the four parallel
' public arrays and writes the OFX header, one STMTTRN per row and a closing balance. The strings
' added to ComboBox1 must match the Case labels in Button1_Click and
' ComboBox1_SelectedIndexChanged exactly. Registering, opening or editing the management workbook
' all end by calling ExcelCardData to reload the number arrays.
Imports System.IO
Imports Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices

Public Class Form1
    ''' <summary>
    ''' Parallel per-row arrays filled by Button1_Click: index k holds the date, name and memo of
    ''' the k-th kept row, and IntCost(k) holds its signed amount. They always stay one slot longer
    ''' than the number of rows kept, so the last element is empty and UBound equals the row count.
    ''' </summary>
    Public strDate(0), strName(0), strMemo(0) As String
    Public IntCost(0) As Integer
    ''' <summary>
    ''' Ten card or account numbers per statement format, in slots 0 to 9. ExcelCardData fills them
    ''' from the management workbook and ComboBox1_SelectedIndexChanged lists them, so ListBox1
    ''' shows new values only after the next selection change.
    ''' </summary>
    Public IntNumMitsuiVisa(9), IntNumRakutenMaster(9), IntNumUFJBank(9), IntNumYokohamaBank(9), IntNumYuchoBank(9) As Long

    Private Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Long)

    ''' <summary>
    ''' ListBox1 stays empty until a format is chosen, because only the selection handler copies
    ''' numbers into it.
    ''' </summary>
    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        '■■銀行リストを取得
        ComboBox1.Items.Add("三井住友VISAクレジットカード")
        ComboBox1.Items.Add("楽天カード(MasterCard)")
        ComboBox1.Items.Add("三菱東京ＵＦＪ銀行")
        ComboBox1.Items.Add("横浜銀行")
        ComboBox1.Items.Add("汎用取り込み形式(ゆうちょ銀行形式)")

        ListBox1.Items.Clear()

        ' The arrays are passed ByRef, so ExcelCardData writes straight into the form's fields; if
        ' the management workbook cannot be opened, it sends the user to ExcelOpenDialog instead.
        ExcelCardData(IntNumMitsuiVisa, IntNumRakutenMaster, IntNumUFJBank, IntNumYokohamaBank, IntNumYuchoBank)

    End Sub

    ''' <summary>
    ''' Reads the rows of the chosen file into the parallel arrays using the selected format's
    ''' column layout, closes Excel, then writes the OFX text. The format name becomes ORG and the
    ''' selected list entry becomes ACCTID; with nothing selected in ListBox1 the account id is
    ''' empty.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click

        '▲▲カード名・カード番号を取得
        Dim strCardname, strCardNumber As String
        strCardname = ComboBox1.SelectedItem
        strCardNumber = ListBox1.SelectedItem

        'テキストダイアログボックスを開く
        Dim ofd As New OpenFileDialog()
        ' The dialog starts in the user's Documents folder and accepts .xls, .xlsx and .csv files;
        ' Excel opens the chosen file whatever its extension.
        ofd.InitialDirectory = System.Environment.GetFolderPath( _
            System.Environment.SpecialFolder.Personal)
        ofd.Filter = "Excelファイル(*.xls;*.xlsx;*.csv)|*.xls;*.xlsx;*.csv"
        ofd.Title = "CSV Data from VISA"
        ofd.RestoreDirectory = True
        ofd.CheckFileExists = True
        ofd.CheckPathExists = True

        ' Cancelling ends the click before Excel is started or the arrays are touched.
        If ofd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Console.WriteLine(ofd.FileName)
        Else
            Return
        End If

        '変数定義------------------------------------------
        Dim ReadFileName As String
        ReadFileName = ofd.FileName

        Dim app As Application
        Dim books As Workbook
        Dim sheet As Worksheet
        Dim i As Integer
        Dim dblFinishRow As Integer
        Dim saveFileName As String
        Dim ObjStream As Object
        Dim temp As String
        Dim temp2 As String
        Dim tmpDate As String
        Dim YyNum As String
        Dim tmpCost As String
        Dim intCount As Integer
        Dim intArrayCount As Integer
        Dim tmpName As String
        '----------------------------------------------------

        'エクセル処理
        'エクセル起動
        app = CreateObject("Excel.Application")
        'Visible設定
        app.Visible = False
        'ファイルを開く、開くファイルはフルパス指定
        books = app.Workbooks.Open(ReadFileName)
        'シートをアクティブ
        Try
            ' A workbook without a usable first sheet ends the conversion here with a message; all
            ' later reads assume sheet 1 holds the statement.
            books.Worksheets(1).activate()
        Catch ex As Exception
            MsgBox("適切なファイルを指定してください。。" & vbLf _
                   , vbCritical, "「OFX変換ツール用のCSV」を選択していますか？")
            Return
        End Try
        'シートインスタンス生成
        sheet = books.Worksheets(1)
        '指定シート行数をセット
        dblFinishRow = (sheet.Cells.SpecialCells(XlCellType.xlCellTypeLastCell).Row)

        ' Each conversion starts again from a single empty slot, dropping rows left from an
        ' earlier click.
        ReDim strDate(0), IntCost(0), strName(0), strMemo(0)
        ' An item that matches none of these labels leaves the arrays empty, which leads to the
        ' no-rows message after Excel is closed.
        Select Case ComboBox1.SelectedItem

            '三井住友VISA
            Case "三井住友VISAクレジットカード"
                ' Two layouts are handled. When the text in row 1, column 2 ends in two asterisks,
                ' the amount comes from column 3 and the memo from column 7; otherwise the amount
                ' comes from column 7 and the memo from column 9. The name is column 2 in both.
                temp = sheet.Cells(1, 2).value

                If Strings.Right(temp, 2) = "**" Then
                    For i = 1 To dblFinishRow
                        '東京三菱銀行は合計行と明細行には縦一番上に2を持つ
                        temp2 = sheet.Cells(i, 1).value
                        ' Only rows whose column-1 text starts with 2 are kept, which skips header
                        ' and text rows: a cell reading 2024/05/17 is kept, while 利用日 is not.
                        If Strings.Left(temp2, 1) = "2" Then
                            ' The date cell's value is stored in the string array as Excel returns
                            ' it, without CDate.
                            strDate(intCount) = sheet.Cells(i, 1).value
                            ' This sign flip is shared by every format: a negative amount loses
                            ' its minus sign, and a positive one v becomes v - 2v. So a charge of
                            ' 1500 is stored as -1500 and a refund of -300 as 300.
                            If sheet.Cells(i, 3).value < 0 Then
                                IntCost(intCount) = Replace(sheet.Cells(i, 3).value, "-", "")
                            Else
                                IntCost(intCount) = sheet.Cells(i, 3).value
                                IntCost(intCount) = IntCost(intCount) - (IntCost(intCount) * 2)
                            End If
                            strName(intCount) = sheet.Cells(i, 2).value
                            strMemo(intCount) = sheet.Cells(i, 7).value
                            intCount = intCount + 1
                            ' All four arrays grow together after each kept row, which keeps the
                            ' one trailing empty slot.
                            ReDim Preserve strDate(intCount), IntCost(intCount), strName(intCount), strMemo(intCount)
                        End If
                    Next i
                Else
                    '  三井住友VISA
                    For i = 1 To dblFinishRow
                        temp2 = sheet.Cells(i, 1).value
                        If Strings.Left(temp2, 1) = "2" Then
                            strDate(intCount) = sheet.Cells(i, 1).value
                            If sheet.Cells(i, 7).value < 0 Then
                                IntCost(intCount) = Replace(sheet.Cells(i, 7).value, "-", "")
                            Else
                                IntCost(intCount) = sheet.Cells(i, 7).value
                                IntCost(intCount) = IntCost(intCount) - (IntCost(intCount) * 2)
                            End If

                            strName(intCount) = sheet.Cells(i, 2).value
                            strMemo(intCount) = sheet.Cells(i, 9).value
                            intCount = intCount + 1
                            ReDim Preserve strDate(intCount), IntCost(intCount), strName(intCount), strMemo(intCount)
                        End If
                    Next i
                End If

            ' Rows start at 2. Column 1 may begin with a two-digit era year instead of a
            ' four-digit year, and the prompt below decides whether such years are rewritten.
            Case "楽天カード(MasterCard)"
                'CSV指定変数
                For j = 2 To dblFinishRow
                    temp = sheet.Cells(j, 1).value
                    temp2 = Strings.Left(temp, 2)
                    Dim dtmToday As DateTime = Today()
                    ' YyNum holds the current year as text, e.g. 2024, so the test below is a
                    ' string comparison, not a numeric one.
                    YyNum = Year(dtmToday)
                    ' The first two characters minus 12 give the proposed year digits: "24"
                    ' becomes "12", and the message offers "2012". A year up to the current
                    ' Reiwa year is Reiwa, plus 18: "06" becomes "24".
                    Dim YyNumm As String = temp2 - 12
                    If temp2 <= Year(dtmToday) - 2018 Then YyNumm = temp2 + 18

                    ' Declared without an initializer inside the loop, so longdate and IntChange
                    ' keep their values from one row to the next. The single Yes/No answer is
                    ' therefore applied to every later row.
                    Dim longdate As Long
                    ' longMoney is an Object, so the raw cell value, whether a number or text, can
                    ' be tested against Nothing below.
                    Dim longMoney As Object

                    Dim IntChange As Integer

                    ' Prompts at most once per conversion, and only when the first two characters
                    ' compare greater than the current-year string in YyNum, or are a Reiwa year.
                    If (temp2 > YyNum Or temp2 <= Year(dtmToday) - 2018) And IntChange = 0 Then
                        '2012年のデータが「12」のように和暦になっている
                        '2つ目以降の和暦メッセージを出さない対処
                        longdate = MsgBox("日付が和暦になっているために年が「 " & temp2 & "年 」になっていました。" & vbLf & _
                                          "西暦「 20" & YyNumm & "年 」に変換します。よろしいですか？ y:変換 n:そのままの年で転記" & vbLf, _
                                          vbQuestion + vbYesNo, "和暦を西暦に変更します。")
                        IntChange = IntChange + 1
                    Else
                        ' Rows with a four-digit year land here. For 2024.05.17, temp2 is 20: the
                        ' string 20 sorts before 2024, and 20 is above the era bound, so no prompt
                        ' appears. Dots become slashes and CDate parses 2024/05/17. Once the
                        ' prompt has been shown, every later row also comes here, because
                        ' IntChange is then 1.
                        temp = Replace(temp, ".", "/")
                        strDate(intCount) = CDate(temp)
                    End If

                    ' Until a prompt has been answered, longdate is 0 and neither case runs, so the
                    ' date set above stands.
                    Select Case longdate
                        ' After a Yes answer, this branch rewrites every later row as well,
                        ' overwriting the date the Else branch just set. Only the first occurrence
                        ' of temp2 is replaced, so 24-05-24 becomes 2012-05-24 and then
                        ' 2012/05/24.
                        Case MsgBoxResult.Yes
                            '和暦が来た場合、西暦に変換
                            '末尾に？が消えない場合の対応（苦肉の策）
                            If Asc(Strings.Right(temp, 1)) = 63 Then temp = Strings.Left(temp, Len(temp) - 1)
                            temp = Replace(temp, temp2, "20" & YyNumm, 1, 1)
                            temp = Replace(temp, "-", "/")
                            strDate(intCount) = CDate(temp)

                        Case MsgBoxResult.No
                            ' On No the text goes to CDate unchanged, so CDate's own rules decide
                            ' the century of the two-digit year.
                            strDate(intCount) = CDate(temp)
                    End Select

                    '支払い　最終請求額 カラム
                    longMoney = sheet.Cells(j, 8).value

                    ' Blank or zero amounts skip the cleanup; text such as 1,500円 goes through it.
                    If Not longMoney = Nothing Then
                        ' Text amounts are normalised before parsing. For \1,500円 the code strips
                        ' 円, a leading ? if there is one, backslashes, slashes and commas, which
                        ' leaves 1500. Any other character left over, apart from surrounding
                        ' spaces or a sign, makes Int32.Parse throw.
                        temp = sheet.Cells(j, 8).value
                        If Strings.Right(temp, 1) = "円" Then temp = Strings.Left(temp, Len(temp) - 1)
                        If Asc(Strings.Left(temp, 1)) = 63 Then temp = Strings.Right(temp, Len(temp) - 1)
                        temp = Replace(temp, "\", "")
                        temp = Replace(temp, "/", "")
                        temp = Replace(temp, ",", "")
                        ' The parsed number is written back into the cell so the sign test below
                        ' reads a number. The workbook is later closed with Close(False), so the
                        ' source file on disk is not changed.
                        tmpCost = int32.Parse(temp)
                        'CSVの値を変更削除する通常の方法

                        sheet.Cells(j, 8).Value = tmpCost
                    End If


                    If sheet.Cells(j, 8).value < 0 Then
                        IntCost(intCount) = Replace(sheet.Cells(j, 8).value, "-", "")
                    Else
                        IntCost(intCount) = sheet.Cells(j, 8).value
                        IntCost(intCount) = IntCost(intCount) - (IntCost(intCount) * 2)
                    End If

                    'strName
                    strName(intCount) = sheet.Cells(j, 4).value
                    'strMemo
                    '本来「ご利用先」に入ることが好ましいがメモの方が好みと言われるケースも考慮
                    strMemo(intCount) = sheet.Cells(j, 5).value

                    '「お支払回数」は取り込まない
                    intCount = intCount + 1
                    ReDim Preserve strDate(intCount), IntCost(intCount), strName(intCount), strMemo(intCount)

                Next j

            ' Keeps rows whose column 1 starts with 2. Column 4 is flipped to a negative amount,
            ' and a positive value in column 5 replaces it as a positive amount. Name and memo
            ' both come from column 3.
            Case "三菱東京ＵＦＪ銀行"
                ' TYPE 1
                For i = 1 To dblFinishRow
                    temp = sheet.Cells(i, 1).value
                    If Strings.Left(temp, 1) = "2" Then
                        '東京三菱銀行は合計行と明細行には縦一番上に2を持つ
                        strDate(intCount) = sheet.Cells(i, 1).value
                        If sheet.Cells(i, 4).value < 0 Then
                            IntCost(intCount) = Replace(sheet.Cells(i, 4).value, "-", "")

                        Else
                            IntCost(intCount) = sheet.Cells(i, 4).value
                            IntCost(intCount) = IntCost(intCount) - (IntCost(intCount) * 2)
                        End If
                        ' 東京三菱銀行の出金入金数値ここから

                        If sheet.Cells(i, 5).value > 0 Then
                            ' For example, column 4 blank and column 5 at 20000 gives 20000;
                            ' column 4 at 3000 and column 5 blank gives -3000.
                            IntCost(intCount) = sheet.Cells(i, 5).value
                        End If
                        'ここまで
                        strName(intCount) = sheet.Cells(i, 3).value
                        strMemo(intCount) = sheet.Cells(i, 3).value
                        intCount = intCount + 1
                        ReDim Preserve strDate(intCount), IntCost(intCount), strName(intCount), strMemo(intCount)
                    End If
                Next i

            ' Dates are handled as in the previous two-digit-year format, with one prompt at most
            ' per conversion, but dots are not turned into slashes. Columns 3 and 2 are cleaned
            ' the same way. Column 2 is flipped to a negative amount unless a positive column 3
            ' replaces it. The name is column 6 and the memo column 4.
            Case "横浜銀行"
                'TYPE 1
                For j = 2 To dblFinishRow
                    temp = sheet.Cells(j, 1).value

                    temp2 = Strings.Left(temp, 2)
                    Dim dtmToday As DateTime = Today()
                    YyNum = Year(dtmToday)
                    Dim YyNumm As String = temp2 - 12
                    If temp2 <= Year(dtmToday) - 2018 Then YyNumm = temp2 + 18

                    Dim longdate As Long

                    Dim IntChange As Integer

                    If (temp2 > YyNum Or temp2 <= Year(dtmToday) - 2018) And IntChange = 0 Then
                        '2012年のデータが「12」のように和暦になっている
                        '2つ目以降の和暦メッセージを出さない対処
                        longdate = MsgBox("日付が和暦になっているために年が「 " & temp2 & "年 」になっていました。" & vbLf & _
                                          "西暦「 20" & YyNumm & "年 」に変換します。よろしいですか？ y:変換 n:そのままの年で転記" & vbLf, _
                                          vbQuestion + vbYesNo, "和暦を西暦に変更します。")
                        IntChange = IntChange + 1
                    Else
                        ' Unlike the previous format, CDate receives the text without turning dots
                        ' into slashes.
                        strDate(intCount) = CDate(temp)
                    End If

                    Select Case longdate
                        Case MsgBoxResult.Yes
                            '和暦が来た場合、西暦に変換
                            '末尾に？が消えない場合の対応（苦肉の策）
                            If Asc(Strings.Right(temp, 1)) = 63 Then temp = Strings.Left(temp, Len(temp) - 1)
                            temp = Replace(temp, temp2, "20" & YyNumm, 1, 1)
                            temp = Replace(temp, "-", "/")
                            strDate(intCount) = CDate(temp)

                        Case MsgBoxResult.No
                            strDate(intCount) = CDate(temp)
                    End Select

                    '支払い　値引き額 カラム
                    If CStr(sheet.Cells(j, 3).value) <> "" Then

                        temp = sheet.Cells(j, 3).value
                        If Strings.Right(temp, 1) = "円" Then temp = Strings.Left(temp, Len(temp) - 1)
                        If Asc(Strings.Left(temp, 1)) = 63 Then temp = Strings.Right(temp, Len(temp) - 1)
                        temp = Replace(temp, "\", "")
                        temp = Replace(temp, "/", "")
                        temp = Replace(temp, ",", "")
                        tmpCost = int32.Parse(temp)
                        'CSVの値を変更削除する通常の方法
                        sheet.Cells(j, 3).Value = tmpCost

                    End If

                    '支払い　最終請求額 カラム
                    If CStr(sheet.Cells(j, 2).value) <> "" Then

                        temp = sheet.Cells(j, 2).value
                        If Strings.Right(temp, 1) = "円" Then temp = Strings.Left(temp, Len(temp) - 1)
                        If Asc(Strings.Left(temp, 1)) = 63 Then temp = Strings.Right(temp, Len(temp) - 1)
                        temp = Replace(temp, "\", "")
                        temp = Replace(temp, "/", "")
                        temp = Replace(temp, ",", "")
                        tmpCost = int32.Parse(temp)

                        ' Written back so the numeric comparisons below read numbers rather than
                        ' text.
                        sheet.Cells(j, 2).Value = tmpCost

                    End If

                    '最終請求額は出金、若しくは支払い額にて指定
                    If sheet.Cells(j, 2).value < 0 Then
                        IntCost(intCount) = Replace(sheet.Cells(j, 2).value, "-", "")
                    Else
                        IntCost(intCount) = sheet.Cells(j, 2).value
                        IntCost(intCount) = IntCost(intCount) - (IntCost(intCount) * 2)
                    End If

                    '支払い金額が0でない場合はIntCostに計上
                    If sheet.Cells(j, 3).value > 0 Then
                        IntCost(intCount) = sheet.Cells(j, 3).value
                    End If

                    'strName
                    strName(intCount) = sheet.Cells(j, 6).value
                    'strMemo
                    strMemo(intCount) = sheet.Cells(j, 4).value

                    '「お支払回数」「支払い金額 」は取り込まない
                    intCount = intCount + 1
                    ReDim Preserve strDate(intCount), IntCost(intCount), strName(intCount), strMemo(intCount)

                Next j
            ' Reading starts at row 1 and stops at the first row whose column 1 is empty, so
            ' anything below a blank row is ignored.
            Case "汎用取り込み形式(ゆうちょ銀行形式)"
                For i = 1 To dblFinishRow
                    temp = sheet.Cells(i, 1).value
                    If temp = "" Then Exit For
                    temp2 = Strings.Left(temp, 2)
                    Dim dtmToday As DateTime = Today()
                    YyNum = Year(dtmToday)
                    Dim YyNumm As String = temp2 - 12
                    If temp2 <= Year(dtmToday) - 2018 Then YyNumm = temp2 + 18
                    Dim longdate As Long
                    Dim IntChange As Integer

                    If (temp2 > YyNum Or temp2 <= Year(dtmToday) - 2018) And IntChange = 0 Then
                        '2012年のデータが「12」のように和暦になっている
                        '2つ目以降の和暦メッセージを出さない対処
                        longdate = MsgBox("日付が和暦になっているために年が「 " & temp2 & "年 」になっていました。" & vbLf & _
                                          "西暦「 20" & YyNumm & "年 」に変換します。よろしいですか？ y:変換 n:そのままの年で転記" & vbLf, _
                                          vbQuestion + vbYesNo, "和暦を西暦に変更します。")
                        IntChange = IntChange + 1
                    Else
                        strDate(intCount) = CDate(temp)
                    End If

                    Select Case longdate
                        Case MsgBoxResult.Yes
                            '和暦が来た場合、西暦に変換
                            '末尾に？が消えない場合の対応（苦肉の策）
                            If Asc(Strings.Right(temp, 1)) = 63 Then temp = Strings.Left(temp, Len(temp) - 1)
                            temp = Replace(temp, temp2, "20" & YyNumm, 1, 1)
                            temp = Replace(temp, "-", "/")
                            strDate(intCount) = CDate(temp)

                        Case MsgBoxResult.No
                            strDate(intCount) = CDate(temp)
                    End Select

                    ' For this format the cleanup removes only 円, a leading ? and commas;
                    ' backslashes and slashes stay in the text passed to Int32.Parse.
                    If CStr(sheet.Cells(i, 3).value) <> "" Then
                        temp = sheet.Cells(i, 3).value
                        If Strings.Right(temp, 1) = "円" Then temp = Strings.Left(temp, Len(temp) - 1)
                        If Asc(Strings.Left(temp, 1)) = 63 Then temp = Strings.Right(temp, Len(temp) - 1)
                        temp = Replace(temp, ",", "")
                        tmpCost = int32.Parse(temp)
                        sheet.Cells(i, 3).Value = tmpCost
                    End If

                    If CStr(sheet.Cells(i, 2).value) <> "" Then
                        temp = sheet.Cells(i, 2).value
                        If Strings.Right(temp, 1) = "円" Then temp = Strings.Left(temp, Len(temp) - 1)
                        If Asc(Strings.Left(temp, 1)) = 63 Then temp = Strings.Right(temp, Len(temp) - 1)
                        temp = Replace(temp, ",", "")
                        tmpCost = int32.Parse(temp)
                        sheet.Cells(i, 2).Value = tmpCost
                    End If

                    '最終請求額は出金、若しくは支払い額にて指定
                    If sheet.Cells(i, 3).value < 0 Then
                        IntCost(intCount) = Replace(sheet.Cells(i, 3).value, "-", "")
                    Else
                        ' Column 3 is flipped to a negative amount, and a positive column 2
                        ' replaces it; the name comes from column 4 and the memo from column 6.
                        IntCost(intCount) = sheet.Cells(i, 3).value
                        IntCost(intCount) = IntCost(intCount) - (IntCost(intCount) * 2)
                    End If

                    '支払い金額が0でない場合はIntCostに計上
                    If sheet.Cells(i, 2).value > 0 Then
                        IntCost(intCount) = sheet.Cells(i, 2).value
                    End If

                    'strName
                    strName(intCount) = sheet.Cells(i, 4).value
                    'strMemo
                    strMemo(intCount) = sheet.Cells(i, 6).value

                    '「お支払回数」「支払い金額 」は取り込まない
                    intCount = intCount + 1
                    ReDim Preserve strDate(intCount), IntCost(intCount), strName(intCount), strMemo(intCount)

                Next i
        End Select


        'エクセル プロセス解放
        Marshal.ReleaseComObject(sheet)
        ' Release runs in sheet, workbook, application order. Close(False) throws away the cell
        ' values written back during cleanup, and Quit followed by the release lets the hidden
        ' Excel process end.
        sheet = Nothing
        'エクセル ブック解放
        books.Close(False)
        Marshal.ReleaseComObject(books)
        books = Nothing
        'エクセル アプリ解放
        app.Quit()
        Marshal.ReleaseComObject(app)
        app = Nothing

        ' UBound 0 means only the initial empty slot exists, so no row matched the chosen layout.
        If UBound(strDate) = 0 Then
            MsgBox("取り込める明細がありませんでした。" & vbLf & "カード・銀行の種類と指定したファイルを確認してください。", vbCritical, "明細がありません")
            Return
        End If

        Dim tmpNow As Date
        tmpNow = Now()

        Dim strInputDate As String
        Dim strStartDate As String
        Dim strEndDate As String
        Dim SendDataHead As String

        ' OFX datetime is local time as yyyyMMddHHmmss with a +9 offset tag, e.g.
        ' 20240517143000[+9:JST]. It is used for both DTSERVER and DTASOF.
        strInputDate = Format(tmpNow, "yyyyMMddHHmmss") & "[+9:JST]"
        tmpDate = Replace(strDate(0), "/", "")
        ' The start is the first day of the first stored row's month: a date reading 2024/05/17
        ' gives 20240517, then 202405, then 20240501000000[+9:JST]. Rows are taken in file order,
        ' so the first row need not be the earliest.
        strStartDate = Strings.Left(tmpDate, 6) & "01000000[+9:JST]"
        ' The last filled row is at UBound - 1 because of the trailing empty slot.
        tmpDate = Replace(strDate(UBound(strDate) - 1), "/", "")
        ' The end uses day 31 of the last stored row's month: 2024/05/30 gives
        ' 20240531000000[+9:JST].
        strEndDate = Strings.Left(tmpDate, 6) & "31000000[+9:JST]"


        ' Plain-text OFX 1.02 header lines come first, then the SGML body, where leaf elements
        ' such as CURDEF have no closing tag.
        SendDataHead = "OFXHEADER:100" & vbCrLf & _
                    "DATA:OFXSGML" & vbCrLf & _
                    "VERSION:102" & vbCrLf & _
                    "SECURITY:NONE" & vbCrLf & _
                    "ENCODING:UTF-8" & vbCrLf & _
                    "CHARSET:CSUNICODE" & vbCrLf & _
                    "COMPRESSION:NONE" & vbCrLf & _
                    "OLDFILEUID:NONE" & vbCrLf & _
                    "NEWFILEUID:NONE" & vbCrLf

        ' Every format, bank ones included, is wrapped as a credit-card statement response. ORG
        ' and ACCTID come from the two selections read at the start of the click.
        SendDataHead = SendDataHead & _
                    "<OFX>" & vbCrLf & _
                    "<SIGNONMSGSRSV1>" & vbCrLf & _
                    "<SONRS>" & vbCrLf & _
                    "<STATUS><CODE>0<SEVERITY>INFO</STATUS>" & vbCrLf & _
                    "<DTSERVER>" & strInputDate & vbCrLf & _
                    "<LANGUAGE>JPN" & vbCrLf & _
                    "<FI>" & vbCrLf & _
                    "<ORG>" & strCardname & vbCrLf & _
                    "</FI>" & vbCrLf & _
                    "</SONRS>" & vbCrLf & _
                    "</SIGNONMSGSRSV1>" & vbCrLf & _
                    "<CREDITCARDMSGSRSV1>" & vbCrLf & _
                    "<CCSTMTTRNRS>" & vbCrLf & _
                    "<TRNUID>0" & vbCrLf & _
                    "<STATUS><CODE>0<SEVERITY>INFO</STATUS>" & vbCrLf & _
                    "<CCSTMTRS>" & vbCrLf & _
                    "<CURDEF>JPY" & vbCrLf & _
                    "<CCACCTFROM>" & vbCrLf & _
                    "<ACCTID>" & strCardNumber & vbCrLf & _
                    "</CCACCTFROM>" & vbCrLf & _
                    "<BANKTRANLIST>" & vbCrLf & _
                    "<DTSTART>" & strStartDate & vbCrLf & _
                    "<DTEND>" & strEndDate & vbCrLf


        '本文作成
        Dim SendDataBody As String
        Dim IntCostTotal As Long
        Dim lngCost As Long
        ' The last filled index; the trailing empty slot is left out.
        intArrayCount = UBound(strDate) - 1
        For intCount = 0 To intArrayCount
            ' Entries that do not read as dates are skipped, so they add nothing to the balance
            ' and produce no STMTTRN.
            If IsDate(strDate(intCount)) Then
                tmpDate = Replace(strDate(intCount), "/", "")
                ' YyNum is reused here as the posted-date string, e.g. 20240517000000[+9:JST].
                YyNum = tmpDate & "000000[+9:JST]"
                tmpName = strName(intCount)
                'Cost計算 出入金の+-値をそのまま加算
                lngCost = IntCost(intCount)
                ' Running total of the signed amounts, written later as BALAMT: a -1500 charge and
                ' a 300 refund give -1200.
                IntCostTotal = lngCost + IntCostTotal
                ' Every row is typed PAYMENT whatever its sign, so only the sign of TRNAMT tells
                ' charges from credits. FITID joins the date digits with the row index: 20240517
                ' and index 3 give 202405173.
                SendDataBody = SendDataBody & _
                    "<STMTTRN>" & vbCrLf & _
                    vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<TRNTYPE>PAYMENT" & vbCrLf & _
                    vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<DTPOSTED>" & YyNum & vbCrLf & _
                    vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<TRNAMT>" & lngCost & vbCrLf & _
                    vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<FITID>" & tmpDate & intCount & vbCrLf & _
                    vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<NAME>" & tmpName & vbCrLf & _
                    "</STMTTRN>" & vbCrLf

            End If
        Next intCount

        Dim SendDataTail As String
        ' LEDGERBAL closes the statement with the running total and the conversion time as its
        ' as-of date.
        SendDataTail = "</BANKTRANLIST>" & vbCrLf & _
                        "<LEDGERBAL>" & vbCrLf & _
                        "<BALAMT>" & IntCostTotal & vbCrLf & _
                        "<DTASOF>" & strInputDate & vbCrLf & _
                        "</LEDGERBAL>" & vbCrLf & _
                        "</CCSTMTRS>" & vbCrLf & _
                        "</CCSTMTTRNRS>" & vbCrLf & _
                        "</CREDITCARDMSGSRSV1>" & vbCrLf & _
                        "</OFX>"
        ' Builds the output path beside the source, ignoring case. a.csv becomes a_output.ofx.
        ' a.xlsx first becomes a_output.ofxx through the .xls replacement, and the last step turns
        ' that into a_output.ofx.
        saveFileName = Replace(ReadFileName, ".csv", "_output.ofx", , , CompareMethod.Text)
        saveFileName = Replace(saveFileName, ".xls", "_output.ofx", , , CompareMethod.Text)
        saveFileName = Replace(saveFileName, ".xlsx", "_output.ofx", , , CompareMethod.Text)
        saveFileName = Replace(saveFileName, ".ofxx", ".ofx", , , CompareMethod.Text)

        ' ADODB.Stream writes the text as UTF-8 to match the ENCODING header. LineSeparator -1 is
        ' CRLF and Type 2 is text mode. WriteText option 1 adds a line separator after each part,
        ' and SaveToFile option 2 overwrites an existing file.
        ObjStream = CreateObject("ADODB.Stream")
        ObjStream.Open()
        ObjStream.CHARSET = "UTF-8"
        ObjStream.LineSeparator = -1
        ObjStream.Type = 2
        ObjStream.WriteText(SendDataHead, 1)
        ObjStream.WriteText(SendDataBody, 1)
        ObjStream.WriteText(SendDataTail, 1)
        ObjStream.SaveToFile(saveFileName, 2)
        ObjStream.Close()
        ObjStream = Nothing
        '確認メッセージOKボタン判定 処理


        MsgBox("変換完了。取り込んだCSVファイルと同じ階層にOFXファイルを保存しました。", vbInformation, "- Complete -")

    End Sub

    ''' <summary>
    ''' Refills ListBox1 with the ten stored numbers for the chosen format. Every slot from 0 to 9
    ''' is added, so unfilled slots show as 0.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged

        ''lisibox初期化
        ListBox1.Items.Clear()

        Dim i As Integer

        '   選択された銀行によって処理を変更

        Select Case ComboBox1.SelectedItem
            Case "三井住友VISAクレジットカード"
                For i = 0 To UBound(IntNumMitsuiVisa)
                    ListBox1.Items.Add(IntNumMitsuiVisa(i))
                Next
            Case "楽天カード(MasterCard)"
                For i = 0 To UBound(IntNumRakutenMaster)
                    ListBox1.Items.Add(IntNumRakutenMaster(i))
                Next
            Case "三菱東京ＵＦＪ銀行"
                For i = 0 To UBound(IntNumUFJBank)
                    ListBox1.Items.Add(IntNumUFJBank(i))
                Next
            Case "横浜銀行"
                For i = 0 To UBound(IntNumYokohamaBank)
                    ListBox1.Items.Add(IntNumYokohamaBank(i))
                Next
            Case "汎用取り込み形式(ゆうちょ銀行形式)"
                For i = 0 To UBound(IntNumYuchoBank)
                    ListBox1.Items.Add(IntNumYuchoBank(i))
                Next
        End Select


    End Sub

    ''' <summary>
    ''' Reads ten numbers for each of the five formats from rows 6 to 15 of the management
    ''' workbook's first sheet into the ByRef arrays. If the workbook cannot be opened, the user is
    ''' sent to ExcelOpenDialog, which calls this function again after saving a copy. A cell that
    ''' cannot become a Long shows the error and stops, so the later slots and arrays keep their
    ''' earlier values.
    ''' </summary>
    Private Function ExcelCardData(ByRef IntNumMitsuiVisa() As Long, ByRef IntNumRakutenMaster() As Long, ByRef intNumUFJBank() As Long, ByRef IntNumYokohamaBank() As Long, ByRef IntNumYuchoBank() As Long)
        'スタートアップ時カード番号抽出
        Dim tmpCardNumberFile = System.Environment.GetFolderPath( _
                                   System.Environment.SpecialFolder.Personal) & "\OFX Converter2管理\カード番号管理表.xls"

        Dim app As Application
        Dim books As Workbook


        ' A hidden Excel instance, used only to read cell values.
        app = CreateObject("Excel.Application")
        app.Visible = False


        Try
            ' カード番号管理表が見つからなかった場合の対処
            books = app.Workbooks.Open(tmpCardNumberFile)
        Catch ex As Exception
            MsgBox("下記フォルダに「カード番号管理表.xls」を投函して下さい。" & System.Environment.GetFolderPath( _
                System.Environment.SpecialFolder.Personal) & "\OFX Converter2管理\" & vbLf, MsgBoxStyle.Critical, "カード番号管理表.xlsが見つかりません。")
            ' On success the registration dialog reloads the arrays itself, so this function just
            ' returns afterwards.
            ExcelOpenDialog()
            Exit Function
        End Try

        Dim sheet As Worksheet = books.Worksheets(1)
        Dim i As Integer

        '三井住友VISA
        Dim IntRow As Integer = 6
        Dim IntColumn As Integer = 3

        For i = 0 To 9
            Try
                ' IntRow walks rows 6 to 15; IntColumn is 3 to 7, in the order IntNumMitsuiVisa,
                ' IntNumRakutenMaster, intNumUFJBank, IntNumYokohamaBank, IntNumYuchoBank.
                IntNumMitsuiVisa(i) = sheet.Cells(IntRow, IntColumn).value
            Catch ex As Exception
                MsgBox(ex.Message)
                Exit Function
            End Try
            IntRow = IntRow + 1
        Next

        '楽天カード
        IntRow = 6
        IntColumn = 4

        For i = 0 To 9
            Try
                IntNumRakutenMaster(i) = sheet.Cells(IntRow, IntColumn).value
            Catch ex As Exception
                MsgBox(ex.Message)
                Exit Function
            End Try
            IntRow = IntRow + 1
        Next

        '三菱東京ＵＦＪ銀行
        IntRow = 6
        IntColumn = 5

        For i = 0 To 9
            Try
                intNumUFJBank(i) = sheet.Cells(IntRow, IntColumn).value
            Catch ex As Exception
                MsgBox(ex.Message)
                Exit Function
            End Try
            IntRow = IntRow + 1
        Next

        '横浜銀行
        IntRow = 6
        IntColumn = 6

        For i = 0 To 9
            Try
                IntNumYokohamaBank(i) = sheet.Cells(IntRow, IntColumn).value
            Catch ex As Exception
                MsgBox(ex.Message)
                Exit Function
            End Try
            IntRow = IntRow + 1
        Next


        '汎用取り込み形式(ゆうちょ銀行形式)
        IntRow = 6
        IntColumn = 7

        For i = 0 To 9
            Try
                IntNumYuchoBank(i) = sheet.Cells(IntRow, IntColumn).value
            Catch ex As Exception
                MsgBox(ex.Message)
                Exit Function
            End Try
            IntRow = IntRow + 1
        Next

        ' Release runs in sheet, workbook, application order. The forced collection and DoEvents
        ' let any remaining runtime wrappers for the Excel objects be finalized, so the hidden
        ' Excel process can exit.
        Marshal.ReleaseComObject(sheet)
        sheet = Nothing
        'エクセル ブック解放
        books.Close(False)
        Marshal.ReleaseComObject(books)
        books = Nothing
        'エクセル アプリ解放
        app.Quit()
        Marshal.ReleaseComObject(app)
        app = Nothing
        GC.Collect()
        System.Windows.Forms.Application.DoEvents()

    End Function

    ''' <summary>
    ''' Lets the user pick a management workbook, checks its layout, saves a copy at the fixed path
    ''' under Documents, then reloads the numbers. The target folder is created first if it is
    ''' missing, so SaveAs has somewhere to write.
    ''' </summary>
    Private Function ExcelOpenDialog()

        'テキストダイアログボックスを開く
        Dim ofd As New OpenFileDialog()
        ofd.InitialDirectory = System.Environment.GetFolderPath( _
            System.Environment.SpecialFolder.Personal)

        If Directory.Exists(System.Environment.GetFolderPath( _
           System.Environment.SpecialFolder.Personal) & "\OFX Converter2管理\") Then
        Else
            Directory.CreateDirectory(System.Environment.GetFolderPath( _
           System.Environment.SpecialFolder.Personal) & "\OFX Converter2管理\")
        End If

        ofd.Filter = "Excelファイル(*.xls;*.xlsx)|*.xls;*.xlsx"
        ofd.Title = "OFX Converter カード番号管理表を登録します。"
        ofd.RestoreDirectory = True
        ofd.CheckFileExists = True
        ofd.CheckPathExists = True

        ' Cancelling ends registration before anything is read or saved, and the arrays keep
        ' whatever they held.
        If ofd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Console.WriteLine(ofd.FileName)
        Else
            Exit Function
        End If

        '変数定義------------------------------------------
        '登録元ファイル
        Dim ReadFileName As String
        ReadFileName = ofd.FileName

        Dim app As Application
        Dim books As Workbook
        Dim sheet As Worksheet

        'エクセル処理
        'エクセル起動
        app = CreateObject("Excel.Application")
        'Visible設定
        app.Visible = False
        'ファイルを開く、開くファイルはフルパス指定
        books = app.Workbooks.Open(ReadFileName)
        'シートインスタンス生成
        sheet = books.Worksheets(1)


        ' Layout check: cell B4 must read No. and cell B5 must read 例： exactly. Any other workbook
        ' is refused before anything is saved.
        If sheet.Cells(4, 2).value = "No." And
            sheet.Cells(5, 2).value = "例：" _
        Then

        Else
            '確認メッセージNGの場合 処理
            MsgBox("取り込まれたファイルはカード番号管理表ではありません。" & vbLf & _
            "またはセルなどが移動していて使用できない状態になっています。", MsgBoxStyle.Critical, "カード番号管理表を登録して下さい")
            Exit Function

        End If

        Dim strSavePath As String = System.Environment.GetFolderPath( _
            System.Environment.SpecialFolder.Personal) & "\OFX Converter2管理\カード番号管理表.xls"

        Try
            ' SaveAs leaves the chosen file as it is and makes the saved copy the one
            ' ExcelCardData reads. An error here stops registration with the error message shown.
            books.SaveAs(strSavePath)
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Function
        End Try

        Marshal.ReleaseComObject(sheet)
        sheet = Nothing
        'エクセル ブック解放
        books.Close(False)
        Marshal.ReleaseComObject(books)
        books = Nothing
        'エクセル アプリ解放
        app.Quit()
        Marshal.ReleaseComObject(app)
        app = Nothing
        GC.Collect()
        System.Windows.Forms.Application.DoEvents()

        ' Reloads now so the new numbers are available without a restart; ListBox1 shows them at
        ' the next format selection.
        ExcelCardData(IntNumMitsuiVisa, IntNumRakutenMaster, IntNumUFJBank, IntNumYokohamaBank, IntNumYuchoBank)

        MsgBox("カード番号管理表を以下のフォルダに保存しました。" & vbLf & _
               System.Environment.GetFolderPath( _
               System.Environment.SpecialFolder.Personal) & "\OFX Converter2管理\", MsgBoxStyle.Information, "登録完了")

    End Function
    Private Sub ヘルプToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ヘルプToolStripMenuItem1.Click
        ' Opens the help page with the system's default handler for web addresses.
        Process.Start("http://ofx-tools.example/free-software/ofx-converter-help01/")
    End Sub

    Private Sub お問い合わせToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles お問い合わせToolStripMenuItem.Click
        Process.Start("http://ofx-tools.example/contact/")
    End Sub

    Private Sub バージョンToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles バージョンToolStripMenuItem.Click
        ver.Show()
    End Sub

    ''' <summary>
    ''' Checks that the management workbook opens, falling back to registration if it does not, and
    ''' closes that Excel instance. It then launches the file through Process1 so the user edits it
    ''' in the associated application. EnableRaisingEvents makes Process1_Exited run when that
    ''' process ends.
    ''' </summary>
    Private Sub カード番号管理表xlsを開くToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles カード番号管理表xlsを開くToolStripMenuItem1.Click

        '変数定義------------------------------------------
        '登録元ファイル
        Dim ReadFileName As String = System.Environment.GetFolderPath( _
            System.Environment.SpecialFolder.Personal) & "\OFX Converter2管理\カード番号管理表.xls"


        Dim app As Application
        Dim books As Workbook


        app = CreateObject("Excel.Application")
        app.Visible = True


        Try
            books = app.Workbooks.Open(ReadFileName)
        Catch ex As Exception
            MsgBox("下記フォルダに「カード番号管理表.xls」を投函して下さい。" & System.Environment.GetFolderPath( _
                System.Environment.SpecialFolder.Personal) & "\OFX Converter2管理\" & vbLf, MsgBoxStyle.Critical, "カード番号管理表.xlsが見つかりません。")
            ExcelOpenDialog()
            Exit Sub
        End Try

        'エクセル ブック解放
        books.Close(False)
        Marshal.ReleaseComObject(books)
        books = Nothing
        'エクセル アプリ解放
        app.Quit()
        Marshal.ReleaseComObject(app)
        app = Nothing
        GC.Collect()
        System.Windows.Forms.Application.DoEvents()

        Process1.StartInfo.FileName = ReadFileName
        Process1.EnableRaisingEvents = True
        Process1.Start()

    End Sub

    ''' <summary>
    ''' Runs when the launched process ends. It starts and quits an Excel instance, then reloads the
    ''' numbers so edits saved to the management workbook appear at the next format selection.
    ''' </summary>
    Private Sub Process1_Exited(sender As Object, e As EventArgs) Handles Process1.Exited

        ' エクセルアプリ制限
        Dim app As Application
        app = CreateObject("Excel.Application")
        app.Quit()
        Marshal.ReleaseComObject(app)
        app = Nothing
        GC.Collect()
        System.Windows.Forms.Application.DoEvents()

        ExcelCardData(IntNumMitsuiVisa, IntNumRakutenMaster, IntNumUFJBank, IntNumYokohamaBank, IntNumYuchoBank)
    End Sub
End Class
