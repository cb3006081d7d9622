Imports NPOI.HSSF.UserModel
Imports WindowsApplication1

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs Form1 as the program does, on a desktop under Xvfb. The user's "OFX Converter2管理" folder is
''' moved aside for each test and put back after it, and statements are written to a folder of the
''' test's own, so the user's folders stay as they were.
''' </summary>
Public MustInherit Class Desktop
    Implements IDisposable

    Protected Shared ReadOnly CardFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "OFX Converter2管理")
    Protected Shared ReadOnly CardBook As String = Path.Combine(CardFolder, "カード番号管理表.xls")
    Private Shared ReadOnly Aside As String = CardFolder & ".test-aside"
    Protected ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "ofx-test-" & Guid.NewGuid().ToString("N"))
    Protected Form As Form1

    Protected Sub New()
        If Directory.Exists(CardFolder) Then Directory.Move(CardFolder, Aside)
        Directory.CreateDirectory(Work)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each open In Application.OpenForms.Cast(Of Form)().ToList()
            open.Dispose()
        Next
        Directory.Delete(Work, True)
        If Directory.Exists(CardFolder) Then Directory.Delete(CardFolder, True)
        If Directory.Exists(Aside) Then Directory.Move(Aside, CardFolder)
    End Sub

    ''' <summary>
    ''' Writes a copy of the template that ships beside the program, filled with numbers(row, issuer)
    ''' in row 6 + row, column C + issuer (ComboBox1's order); a cell left Nothing stays blank.
    ''' </summary>
    Protected Shared Sub WriteCardBook(fileName As String, numbers As Object(,))
        Dim template = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "カード番号管理表.xls")
        Dim book As New HSSFWorkbook(New MemoryStream(File.ReadAllBytes(template)))
        For row = 0 To 9
            For issuer = 0 To 4
                Dim cell = book.GetSheetAt(0).GetRow(5 + row).CreateCell(2 + issuer)
                If TypeOf numbers(row, issuer) Is String Then
                    cell.SetCellValue(CStr(numbers(row, issuer)))
                ElseIf numbers(row, issuer) IsNot Nothing Then
                    cell.SetCellValue(CDbl(numbers(row, issuer)))
                End If
            Next
        Next
        Directory.CreateDirectory(Path.GetDirectoryName(fileName))
        Using stream As New FileStream(fileName, FileMode.Create)
            book.Write(stream)
        End Using
    End Sub

    ''' <summary>Runs the action, answering the dialogs it shows in order; returns their captions.</summary>
    Protected Shared Function Answering(action As Action, ParamArray answers As String()) As List(Of String)
        Using dialogs As New Dialogs(answers)
            action()
            Return dialogs.Shown
        End Using
    End Function

    ''' <summary>Creates and shows Form1 as the program does, answering what its start shows.</summary>
    Protected Function Start(ParamArray answers As String()) As List(Of String)
        Form = New Form1()
        Return Answering(AddressOf Form.Show, answers)
    End Function

    Protected Function Control(Of T As Control)(name As String) As T
        Return CType(Form.Controls(name), T)
    End Function

    Protected Function MenuItem(menu As String, item As String) As ToolStripMenuItem
        Dim strip = Control(Of MenuStrip)("MenuStrip1")
        Return CType(CType(strip.Items(menu), ToolStripMenuItem).DropDownItems(item), ToolStripMenuItem)
    End Function

    ''' <summary>Picks an issuer in ComboBox1 and returns what ListBox1 then lists.</summary>
    Protected Function Numbers(issuer As String) As String()
        Dim combo = Control(Of ComboBox)("ComboBox1")
        combo.SelectedIndex = -1
        combo.SelectedItem = issuer
        Return Control(Of ListBox)("ListBox1").Items.Cast(Of Object)().Select(Function(n) CStr(n)).ToArray()
    End Function

End Class

''' <summary>
''' Answers the program's modal dialogs from a timer that keeps ticking inside their modal loops: a file
''' dialog gets a full path, or "Cancel"; a message box the text of the button to press. The caption
''' of each dialog answered is kept in order.
''' </summary>
Public NotInheritable Class Dialogs
    Implements IDisposable

    Public ReadOnly Shown As New List(Of String)
    Private ReadOnly answers As Queue(Of String)
    Private WithEvents ticker As New Timer With {.Interval = 100}
    Private answered As Form

    Public Sub New(answers As String())
        Me.answers = New Queue(Of String)(answers)
        ticker.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ticker.Dispose()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs) Handles ticker.Tick
        For Each dialog In Application.OpenForms.Cast(Of Form)().ToList()
            If dialog Is answered OrElse Not dialog.Visible Then Continue For
            Dim kind = dialog.GetType().Name
            If kind <> "MessageBoxForm" AndAlso kind <> "DialogForm" Then Continue For
            answered = dialog
            Shown.Add(dialog.Text)
            If answers.Count = 0 Then
                dialog.Close()
                Return
            End If
            Dim reply = answers.Dequeue()
            If kind = "DialogForm" AndAlso reply <> "Cancel" Then
                Dim boxes = Nested(dialog).Where(Function(c) c.GetType() Is GetType(ComboBox))
                boxes.OrderBy(Function(c) c.Location.Y).First().Text = reply
                reply = "Open"
            End If
            CType(Nested(dialog).First(Function(c) TypeOf c Is Button AndAlso c.Text = reply), Button).PerformClick()
            Return
        Next
    End Sub

    Private Shared Iterator Function Nested(parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each grandchild In Nested(child)
                Yield grandchild
            Next
        Next
    End Function

End Class
