Imports System.Text
Imports System.Text.RegularExpressions

Public Class ConvertTests
    Inherits Desktop

    ''' <summary>
    ''' Writes the statement lines as a Shift_JIS CSV, picks the issuer, presses Button1 and answers
    ''' the file dialog, then the given answers, then the completion message. Returns the OFX
    ''' written beside the statement.
    ''' </summary>
    Private Function Convert(issuer As String, ParamArray lines As String()) As String
        Return ConvertWith(issuer, {}, lines)
    End Function

    Private Function ConvertWith(issuer As String, answers As String(), lines As String(), Optional name As String = "明細.csv") As String
        Dim statement = Path.Combine(Work, name)
        File.WriteAllLines(statement, lines, Encoding.GetEncoding(932))
        Pick(issuer)
        Dim shown = Answering(AddressOf Control(Of Button)("Button1").PerformClick, {statement}.Concat(answers).Concat({"OK"}).ToArray())
        Assert.Equal(answers.Length + 2, shown.Count)
        Assert.Equal("- Complete -", shown.Last())
        Return File.ReadAllText(Path.Combine(Work, Path.GetFileNameWithoutExtension(name) & "_output.ofx"))
    End Function

    ''' <summary>Starts Form1 with one card number an issuer, and picks the issuer and its number.</summary>
    Private Sub Pick(issuer As String)
        Dim cards(9, 4) As Object
        For column = 0 To 4
            cards(0, column) = 4980000000000001.0 + column
        Next
        WriteCardBook(CardBook, cards)
        Start()
        Numbers(issuer)
        Control(Of ListBox)("ListBox1").SelectedIndex = 0
    End Sub

    ''' <summary>The values of every line of the OFX that starts with the tag.</summary>
    Private Shared Function Tags(ofx As String, tag As String) As String()
        Return Regex.Matches(ofx, "<" & tag & ">([^\r\n<]*)\r\n").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    Private Shared Sub AssertStatement(ofx As String, org As String, acctid As String, start As String, ending As String, posted As String(), amounts As String(), names As String(), balance As String)
        Assert.Equal({org}, Tags(ofx, "ORG"))
        Assert.Equal({acctid}, Tags(ofx, "ACCTID"))
        Assert.Equal({start & "000000[+9:JST]"}, Tags(ofx, "DTSTART"))
        Assert.Equal({ending & "000000[+9:JST]"}, Tags(ofx, "DTEND"))
        Assert.Equal(posted.Select(Function(d) d & "000000[+9:JST]"), Tags(ofx, "DTPOSTED"))
        Assert.Equal(amounts, Tags(ofx, "TRNAMT"))
        Assert.Equal(names, Tags(ofx, "NAME"))
        Assert.Equal({balance}, Tags(ofx, "BALAMT"))
    End Sub

    <Fact>
    Public Sub MitsuiVisaStatementsInBothLayouts()
        ' Without "**" at the end of B1: amount in column 7, memo in column 9.
        Dim ofx = Convert("三井住友VISAクレジットカード",
                          "ご利用日,ご利用店名,ご利用者,支払区分,,,ご利用金額,,メモ",
                          "2012/3/15,ＡＢＣストア,本人,1回,,,1500,,",
                          "2012/4/2,返品 ＡＢＣストア,本人,1回,,,-800,,",
                          ",合計,,,,,700,,")
        Assert.StartsWith(Encoding.UTF8.GetString(Encoding.UTF8.GetPreamble()) & "OFXHEADER:100" & vbCrLf, ofx)
        AssertStatement(ofx, "三井住友VISAクレジットカード", "4980000000000001", "20120301", "20120431",
                        {"20120315", "20120402"}, {"-1500", "800"}, {"ＡＢＣストア", "返品 ＡＢＣストア"}, "-700")

        ' B1 ending in "**": amount in column 3. The extension in upper case is replaced all the same.
        ofx = ConvertWith("三井住友VISAクレジットカード", {}, {
                          "三井住友 太郎 様,4980-****-****-****",
                          "2012/5/1,ＸＹＺ書店,""2,300"",1回,,,"}, "請求.CSV")
        AssertStatement(ofx, "三井住友VISAクレジットカード", "4980000000000001", "20120501", "20120531",
                        {"20120501"}, {"-2300"}, {"ＸＹＺ書店"}, "-2300")
    End Sub

    <Fact>
    Public Sub RakutenWarekiDatesTakeTheFirstAnswerForEveryRow()
        Dim ofx = ConvertWith("楽天カード(MasterCard)", {"Yes"}, {
                              "利用日,利用店名,利用者,利用店名・商品名,メモ,支払方法,利用金額,支払総額,手数料",
                              "24-03-15,ﾗｸﾃﾝｲﾁﾊﾞ,本人,楽天市場,,1回払い,1500,1500円,0",
                              "24-03-20,ﾗｸﾃﾝｲﾁﾊﾞ,本人,楽天市場 返品,,1回払い,-800,-800,0"})
        AssertStatement(ofx, "楽天カード(MasterCard)", "4980000000000002", "20120301", "20120331",
                        {"20120315", "20120320"}, {"-1500", "800"}, {"楽天市場", "楽天市場 返品"}, "-700")

        ' A year of the current era: 06 is 2024.
        ofx = ConvertWith("楽天カード(MasterCard)", {"Yes"}, {"利用日", "06-03-15,ﾗｸﾃﾝｲﾁﾊﾞ,本人,楽天市場,,1回払い,1500,1500,0"})
        Assert.Equal({"20240315000000[+9:JST]"}, Tags(ofx, "DTPOSTED"))
    End Sub

    <Fact>
    Public Sub BankStatementsWithWithdrawalsAndDeposits()
        Dim ofx = Convert("三菱東京ＵＦＪ銀行",
                          "日付,摘要,摘要内容,支払い金額,預かり金額,差引残高",
                          "2012/3/15,カード,ＡＴＭ引出,""10,000"",,""90,000""",
                          "2012/3/25,振込,キュウヨ,,""250,000"",""340,000""")
        AssertStatement(ofx, "三菱東京ＵＦＪ銀行", "4980000000000003", "20120301", "20120331",
                        {"20120315", "20120325"}, {"-10000", "250000"}, {"ＡＴＭ引出", "キュウヨ"}, "240000")

        ' Amounts written as text or as numbers.
        ofx = Convert("横浜銀行",
                      "日付,お引出し,お預入れ,摘要,,お取引内容",
                      "2012/4/5,""1,500円"",,カード,,ｺﾝﾋﾞﾆ",
                      "2012/4/25,,30000,振込,,ｷｭｳﾖ")
        AssertStatement(ofx, "横浜銀行", "4980000000000004", "20120401", "20120431",
                        {"20120405", "20120425"}, {"-1500", "30000"}, {"ｺﾝﾋﾞﾆ", "ｷｭｳﾖ"}, "28500")

        ' Wareki dates and amounts written as text, with no header line.
        ofx = ConvertWith("汎用取り込み形式(ゆうちょ銀行形式)", {"Yes"}, {
                          "24-05-15,,""1,200円"",ﾃﾞﾝｷﾀﾞｲ,,",
                          "24-05-25,""50,000円"",,ﾌﾘｺﾐ,,"})
        AssertStatement(ofx, "汎用取り込み形式(ゆうちょ銀行形式)", "4980000000000005", "20120501", "20120531",
                        {"20120515", "20120525"}, {"-1200", "50000"}, {"ﾃﾞﾝｷﾀﾞｲ", "ﾌﾘｺﾐ"}, "48800")

        ' Western dates and an amount written as a number.
        ofx = Convert("汎用取り込み形式(ゆうちょ銀行形式)", "2012/6/15,,1200,ﾃﾞﾝｷﾀﾞｲ,,")
        Assert.Equal({"20120615000000[+9:JST]"}, Tags(ofx, "DTPOSTED"))
    End Sub

    <Fact>
    Public Sub CancellingOrReadingNoRowsWritesNothing()
        Convert("三井住友VISAクレジットカード", "2012/3/15,ＡＢＣストア,本人,1回,,,1500,,")
        File.Delete(Path.Combine(Work, "明細_output.ofx"))
        Dim click As Action = AddressOf Control(Of Button)("Button1").PerformClick
        Assert.Equal({"CSV Data from VISA"}, Answering(click, "Cancel"))

        ' With no issuer picked no rows are read, and the last conversion's rows are not written again.
        Control(Of ComboBox)("ComboBox1").SelectedIndex = -1
        Assert.Equal({"CSV Data from VISA", "明細がありません"}, Answering(click, Path.Combine(Work, "明細.csv"), "OK"))
        Assert.Empty(Directory.GetFiles(Work, "*.ofx"))
    End Sub

End Class
