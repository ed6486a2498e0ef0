''' <summary>
''' A window that opens a database access object for the .mdb file in the application's startup
''' folder when it loads. The confirm button then looks up the staff code typed in TextBox1 and
''' shows the matching name in TextBox2. The load handler must run first, because it creates the
''' shared connection object.
''' </summary>
Public Class FormProg
    Dim db As lightbox.db.DbInterface
    <STAThread()>
    Public Shared Sub Main()
        Application.Run(New FormProg)
    End Sub

    Private Sub 初期処理(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim path As String
        path = Application.StartupPath
        path &= "\販売管理C.mdb"
        MessageBox.Show(path)

        db = New lightbox.db.DbAccess(path)

    End Sub

    Private Sub 確認_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 確認.Click
        ' A failed connection shows the object's error text and skips the query.
        If Not (db.Connect) Then
            MessageBox.Show(db.myError)
            Exit Sub
        End If
        Dim sql As String
        sql = "SELECT * from 社員マスタ where 社員コード = "
        '社員コードをTextBox1から取得して検索する 'の間につける→　'1'　コードは文字列なのでさらに'で挟む
        sql &= "'" & TextBox1.Text.Replace("'", "''") & "'"
        If db.QueryAndRead(sql) Then
            '検索してあったら画面に出す。
            TextBox2.Text = db.GetValue("氏名")
        Else
            ' The connection is closed on both the not-found path and the found path.
            db.Close()
            MessageBox.Show("データがありません")
            Exit Sub
        End If
        db.Close()

    End Sub
End Class
