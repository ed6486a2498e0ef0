' VB.NET Form アプリケーション(FormProg): Load のメッセージに答えて開き、確認ボタンで検索する
Public Class FormProgTests
    Implements IDisposable

    Private ReadOnly form As New FormProg()
    ''' <summary>
    ''' Texts of the message boxes that Act closed; Lookup clears it before each search.
    ''' </summary>
    Private ReadOnly shown As New List(Of String)           ' 出たメッセージ

    Public Sub New()
        ' Show runs Load, whose message box would block without Act answering it.
        Act(AddressOf form.Show)
        ' The database is swapped only after Load, so the Load message still shows the
        ' StartupPath-based path.
        UseDatabase(form, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "販売管理C.mdb"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    ' act の間に出たメッセージボックスを閉じて、その文を shown に残す
    Private Sub Act(ByVal act As Action)
        WithDialogs(act, Sub(dlg) shown.Add(CloseMessage(dlg)))
    End Sub

    ' キー項目に code を入れて確認し、２つ目の欄を返す
    Private Function Lookup(ByVal code As String) As String
        shown.Clear()
        CType(Member(form, "TextBox1"), TextBox).Text = code
        Act(Sub() CType(Member(form, "確認"), Button).PerformClick())
        Return CType(Member(form, "TextBox2"), TextBox).Text
    End Function

    <Fact>
    Public Sub StartShowsTheDatabasePathThenTheWindow()
        Assert.Equal({Application.StartupPath & "\販売管理C.mdb"}, shown)
        Assert.True(form.Visible)
    End Sub

    <Fact>
    Public Sub LookupShowsTheNameOfAKnownCodeElseNoData()
        Assert.Equal("山田 太郎", Lookup("1001"))
        Assert.Equal("長谷川 綾", Lookup("3008"))
        Assert.Empty(shown)
        Lookup("9999")
        Assert.Equal({"データがありません"}, shown)
        ' 引用符はコードの一部として検索され、SQL を変えない
        Assert.Equal("長谷川 綾", Lookup("1001' or '1'='1"))
        Assert.Equal({"データがありません"}, shown)
        ' An empty myError shows the quoted input caused no SQL error.
        Assert.Equal("", CType(Member(form, "db"), DbAccess).myError)
    End Sub

    <Fact>
    Public Sub UnopenableDatabaseShowsDbError()
        UseDatabase(form, Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString(), "販売管理C.mdb"))
        Lookup("1001")
        ' The single message shown is the Connect failure text kept in myError.
        Assert.Equal({CType(Member(form, "db"), DbAccess).myError}, shown)
        Assert.NotEmpty(shown(0))
    End Sub
End Class
