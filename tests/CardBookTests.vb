Imports System.Reflection
Imports System.Threading
Imports NPOI.HSSF.UserModel
Imports WindowsApplication1

Public Class CardBookTests
    Inherits Desktop

    ''' <summary>
    ''' The captions of the first two message boxes Form1 shows when the workbook at CardBook is not
    ''' there.
    ''' </summary>
    Private Const Missing = "カード番号管理表.xlsが見つかりません。"
    Private Const Register = "OFX Converter カード番号管理表を登録します。"

    <Fact>
    Public Sub StartingWithoutTheWorkbookRegistersAFilledTemplate()
        Dim cards(9, 4) As Object
        cards(1, 2) = 12345678.0
        Dim filled = Path.Combine(Work, "記入済み.xls")
        WriteCardBook(filled, cards)

        ' The answers are OK to the missing-workbook box, the filled file's path to the register
        ' box's file dialog, and OK to the completion box.
        Assert.Equal({Missing, Register, "登録完了"}, Start("OK", filled, "OK"))
        Assert.True(File.Exists(CardBook))
        ' The Double 12345678 lists as plain digits, without a decimal part.
        Assert.Equal("12345678", Numbers("三菱東京ＵＦＪ銀行")(1))
    End Sub

    <Fact>
    Public Sub EditingAMissingWorkbookOffersToRegisterAndRefusesOneWithoutTheMarks()
        WriteCardBook(CardBook, New Object(9, 4) {})
        Start()
        ' The form has already started with a workbook, so only the menu path meets the missing
        ' file.
        File.Delete(CardBook)
        Dim other = Path.Combine(Work, "他の表.xls")
        Dim book As New HSSFWorkbook()
        ' A readable workbook whose only cell is B4, so registering it must be refused on content,
        ' not on format.
        book.CreateSheet().CreateRow(3).CreateCell(1).SetCellValue("日付")
        Using stream As New FileStream(other, FileMode.Create)
            book.Write(stream)
        End Using

        Dim edit = MenuItem("口座管理票DataListxlsを開くToolStripMenuItem", "カード番号管理表xlsを開くToolStripMenuItem1")
        ' After the refusal no file is left at CardBook.
        Assert.Equal({Missing, Register, "カード番号管理表を登録して下さい"}, Answering(AddressOf edit.PerformClick, "OK", other, "OK"))
        Assert.False(File.Exists(CardBook))
    End Sub

    <Fact>
    Public Sub WhenTheEditorExitsTheNumbersAreReloaded()
        Dim cards(9, 4) As Object
        cards(0, 0) = 1111.0
        WriteCardBook(CardBook, cards)
        Start()
        Assert.Equal("1111", Numbers("三井住友VISAクレジットカード")(0))
        cards(0, 0) = 2222.0
        ' The list still holds 1111 here, so 2222 can only appear through a reload.
        WriteCardBook(CardBook, cards)

        ' The editor's place is taken by a program that ends at once.
        Dim editor = CType(GetType(Form1).GetProperty("Process1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form), Process)
        editor.StartInfo.FileName = "true"
        editor.StartInfo.UseShellExecute = False
        editor.Start()
        ' Polls up to 100 times, 100 ms apart. DoEvents runs the form's message loop so it can act
        ' on the process exit on this thread.
        For wait = 1 To 100
            Application.DoEvents()
            If Numbers("三井住友VISAクレジットカード")(0) = "2222" Then Exit For
            Thread.Sleep(100)
        Next
        Assert.Equal("2222", Numbers("三井住友VISAクレジットカード")(0))
    End Sub

    <Fact>
    Public Sub ACardNumberThatIsNotANumberStopsTheLoad()
        Dim cards(9, 4) As Object
        cards(0, 0) = 1111.0
        cards(0, 1) = 2222.0
        cards(1, 1) = "未定"
        cards(0, 3) = 4444.0
        WriteCardBook(CardBook, cards)

        ' The one dialog shown is the load error.
        Assert.Single(Start("OK"))
        Assert.Equal("1111", Numbers("三井住友VISAクレジットカード")(0))
        ' 2222 stays and the text cell lists as 0, as does the fourth issuer's 4444. The load kept
        ' what it had read, issuer by issuer, and stopped at the text.
        Assert.Equal({"2222", "0"}, Numbers("楽天カード(MasterCard)").Take(2))
        Assert.Equal("0", Numbers("横浜銀行")(0))
    End Sub

End Class
