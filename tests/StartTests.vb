Imports WindowsApplication1

Public Class StartTests
    Inherits Desktop

    <Fact>
    Public Sub PickingAnIssuerListsItsTenNumbersFromTheWorkbook()
        Dim cards(9, 4) As Object
        ' This 16-digit value is below 2^53, so the Double holds it exactly and the list can show
        ' every digit.
        cards(0, 1) = 5210123412341234.0
        cards(2, 1) = 1234.0
        cards(0, 3) = 7777777.0
        WriteCardBook(CardBook, cards)

        ' With the workbook in place, starting shows no dialog.
        Assert.Empty(Start())
        ' Every issuer lists ten entries, and blank cells list as "0".
        Assert.Equal({"5210123412341234", "0", "1234", "0", "0", "0", "0", "0", "0", "0"}, Numbers("楽天カード(MasterCard)"))
        Assert.Equal("7777777", Numbers("横浜銀行")(0))
    End Sub

    <Fact>
    Public Sub TheVersionMenuShowsTheProgramsNameAndVersion()
        WriteCardBook(CardBook, New Object(9, 4) {})
        Start()
        MenuItem("ヘルプToolStripMenuItem", "バージョンToolStripMenuItem").PerformClick()
        Dim shown = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Name = "ver")
        Assert.True(shown.Visible)
        Assert.Equal("OFX Converter", shown.Controls("Label1").Text)
        Assert.Equal("Version 1.0.0.0", shown.Controls("Label2").Text)
    End Sub

End Class
