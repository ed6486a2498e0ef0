<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' 印刷処理サンプル(Form1): プログラムと同じく Show して、ボタン・メニューから動かす
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a fresh form; the constructor shows it and hooks the counters below.
    ''' </summary>
    Private ReadOnly form As New Form1()
    Private pages As Integer                                ' PrintPage の回数
    Private runs As Integer                                 ' EndPrint の回数

    Public Sub New()
        form.Show()
        ' The form's PrintDocument is read by reflection so that preview and real printing both
        ' update pages and runs.
        Dim pd As PrintDocument = CType(Member(form, "pd"), PrintDocument)
        AddHandler pd.PrintPage, Sub() pages += 1
        AddHandler pd.EndPrint, Sub() runs += 1
        ' Default database next to the test assembly; a test may swap it again with UseDatabase.
        UseDatabase(form, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "販売管理C.mdb"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    Private Sub ClickPrint()
        CType(Member(form, "印刷"), Button).PerformClick()
    End Sub

    ' 印刷開始でプレビューを開き、ページができたら閉じる。出たメッセージを返す
    Private Function Preview(ByVal open As Action) As List(Of String)
        Dim messages As New List(Of String)
        ' The preview is closed only once a new EndPrint shows its pages were built, or once a
        ' message box has appeared and no pages will come.
        Dim before As Integer = runs
        ' Called on every timer tick with the top modal form; message boxes are closed and their
        ' text collected, other dialogs are left open until a condition below holds.
        WithDialogs(open, Sub(dlg)
                              Dim text As String = CloseMessage(dlg)
                              If text IsNot Nothing Then
                                  messages.Add(text)
                              ElseIf runs > before OrElse messages.Count > 0 Then
                                  dlg.Close()
                              End If
                          End Sub)
        Return messages
    End Function

    <Fact>
    Public Sub StatusBarAsksForAClickWhileTheMouseIsOnTheButton()
        Dim status As ToolStripStatusLabel = CType(Member(form, "ステータス"), ToolStripStatusLabel)
        Dim button As Button = CType(Member(form, "印刷"), Button)
        Assert.Equal("印刷処理サンプルです", status.Text)
        Raise(button, "OnMouseEnter", EventArgs.Empty)
        Assert.Equal("クリックして下さい", status.Text)
        Raise(button, "OnMouseLeave", EventArgs.Empty)
        Assert.Equal("印刷処理サンプルです", status.Text)
    End Sub

    <Fact>
    Public Sub ButtonAndMenuPreviewTheSameTwoPages()
        ' One preview prints two pages, so the count grows 2, then 4 after the menu item.
        Assert.Empty(Preview(AddressOf ClickPrint))
        Assert.Equal(2, pages)
        Assert.Empty(Preview(Sub() CType(Member(form, "印刷開始_MenuItem"), ToolStripMenuItem).PerformClick()))
        Assert.Equal(4, pages)
    End Sub

    <Fact>
    Public Sub PrinterChoiceCancelPrintsNothingAndOkPrintsTheReportOnce()
        Dim pdfs As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        ' Counting the existing PDFs lets the loop below notice the new one.
        Dim before As Integer = If(Directory.Exists(pdfs), Directory.GetFiles(pdfs, "*.pdf").Length, 0)
        ' The first printer dialog is cancelled and the second accepted.
        Dim answers As New Queue(Of String)({"Cancel", "OK"})
        ' 製造部の給与を４倍にして、所属計を１千万円以上にする
        Dim copy As String = Path.GetTempFileName()
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "販売管理C.mdb"), copy, True)
        Using conn As New SqliteConnection("Data Source=" & copy)
            conn.Open()
            Call New SqliteCommand("update 社員マスタ set 給与 = 給与 * 4 where 所属 = '30'", conn).ExecuteNonQuery()
        End Using
        UseDatabase(form, copy)
        Dim clicked As Boolean = False
        WithDialogs(AddressOf ClickPrint,
                    Sub(dlg)
                        ' A preview window has a ToolBar as its first control; any other modal
                        ' form is taken to be the printer choice dialog.
                        Dim bar As ToolBar = TryCast(dlg.Controls(0), ToolBar)
                        If bar Is Nothing Then                          ' プリンタ選択のダイアログ
                            CType(If(answers.Dequeue() = "OK", dlg.AcceptButton, dlg.CancelButton), Button).PerformClick()
                        ElseIf runs > 0 AndAlso Not clicked Then        ' ページができたプレビュー
                            ' With both answers used up, the preview is closed.
                            If answers.Count = 0 Then
                                dlg.Close()
                            Else
                                clicked = True
                                ' BeginInvoke lets this tick return before the click opens the
                                ' modal printer dialog, which later ticks answer.
                                dlg.BeginInvoke(Sub()
                                                    Raise(bar, "OnButtonClick", New ToolBarButtonClickEventArgs(bar.Buttons(0)))
                                                    clicked = False
                                                End Sub)
                            End If
                        End If
                    End Sub)
        ' Two runs and four pages: the preview plus one real print after OK; the cancelled choice
        ' adds neither.
        Assert.Equal(2, runs)
        Assert.Equal(4, pages)

        Dim text As String = Nothing
        ' Polls for at most 60 × 500 ms, about 30 seconds.
        For i As Integer = 1 To 60                              ' cups-pdf が書き終えるまで待つ
            If Directory.Exists(pdfs) AndAlso Directory.GetFiles(pdfs, "*.pdf").Length > before Then
                text = PdfText(Directory.GetFiles(pdfs, "*.pdf").OrderBy(Function(f) File.GetLastWriteTime(f)).Last())
                ' PdfText returns Nothing while pdftotext fails, so the loop keeps waiting for a
                ' readable file.
                If text IsNot Nothing Then Exit For
            End If
            Threading.Thread.Sleep(500)
        Next
        Assert.NotNull(text)
        ' pdftotext ends each page with a form feed (ChrW(12)); trimming the last one leaves
        ' exactly one string per page.
        Dim sheets As String() = text.TrimEnd(ChrW(12)).Split(ChrW(12))
        Assert.Equal(2, sheets.Length)
        ' 営業部の合計が入らなかった１ページ目の次は、その所属の見出しと合計から始まる
        Assert.Matches("所属\s+営業部\s+合計\s+3,988,000\s+所属\s+製造部", sheets(1))
        Assert.Matches("合計\s+11,272,000", sheets(1))
        Assert.Contains("1001", sheets(0))
        Assert.Contains("320,000", sheets(0))
    End Sub

    Private Shared Function PdfText(ByVal pdf As String) As String
        ' -layout keeps the columns on one line and "-" sends the text to standard output, which
        ' needs UseShellExecute off to be redirected.
        Dim p As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim text As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return If(p.ExitCode = 0, text, Nothing)
    End Function

    <Fact>
    Public Sub UnopenableOrUnqueryableDatabaseShowsDbErrorAndNoPage()
        ' The GUID folder does not exist, so the file cannot exist and Connect fails.
        Dim missing As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString(), "販売管理C.mdb")
        UseDatabase(form, missing)
        Dim messages As List(Of String) = Preview(AddressOf ClickPrint)
        Assert.NotEmpty(messages)
        ' Every message shown is the DbAccess error text.
        Assert.All(messages, Sub(m) Assert.Equal(CType(Member(form, "db"), DbAccess).myError, m))
        ' Connect must not have created the missing file.
        Assert.False(File.Exists(missing))

        ' GetTempFileName creates an empty file that opens as a database with no tables, so the
        ' query fails.
        Dim empty As String = Path.GetTempFileName()
        UseDatabase(form, empty)
        messages = Preview(AddressOf ClickPrint)
        Assert.Contains("no such table", messages(0))
        Assert.Equal(0, pages)
    End Sub

    <Fact>
    Public Sub NoDepartmentRowsShowsNoData()
        Dim file As String = Path.GetTempFileName()
        Using conn As New SqliteConnection("Data Source=" & file)
            conn.Open()
            ' The data holds one employee and one code-name row of 区分 1; the form is expected to
            ' find nothing to print.
            Dim cmd As New SqliteCommand("create table 社員マスタ (社員コード text, 氏名 text, 氏名カナ text, 所属 text, 給与 integer);" &
                                         "create table コード名称マスタ (区分 integer, コード text, 名称 text);" &
                                         "insert into 社員マスタ values ('1', '山田', 'ヤマダ', '10', 100);" &
                                         "insert into コード名称マスタ values (1, '10', '男性');", conn)
            cmd.ExecuteNonQuery()
        End Using
        UseDatabase(form, file)
        ' Distinct folds any repeats of the same message into one.
        Assert.Equal({"印字データが存在しません"}, Preview(AddressOf ClickPrint).Distinct())
        Assert.Equal(0, pages)
    End Sub
End Class
