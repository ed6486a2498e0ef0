' テストの補助: フォームの非公開メンバーと、モーダルダイアログへの応答
Module Ui
    ''' <summary>
    ''' Reaches both private and public instance members.
    ''' </summary>
    Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ' フォームの Dim 変数、または WithEvents のコントロール
    Function Member(ByVal o As Object, ByVal name As String) As Object
        ' A field is tried first; for a WithEvents control VB exposes a property of that name, so
        ' the property lookup handles it.
        Dim f As FieldInfo = o.GetType().GetField(name, Flags)
        If f IsNot Nothing Then Return f.GetValue(o)
        Return o.GetType().GetProperty(name, Flags).GetValue(o)
    End Function

    Sub SetMember(ByVal o As Object, ByVal name As String, ByVal value As Object)
        ' Only fields can be set, so db must be a field of the form.
        o.GetType().GetField(name, Flags).SetValue(o, value)
    End Sub

    ' フォームの db を file のデータベースにする
    Sub UseDatabase(ByVal form As Form, ByVal file As String)
        ' DbAccess does not connect until the form calls Connect, so the swap takes effect on the
        ' next database use.
        SetMember(form, "db", New DbAccess(file))
    End Sub

    ' Protected な OnXxx(EventArgs) を呼んでイベントを起こす
    Sub Raise(ByVal c As Object, ByVal method As String, ByVal e As EventArgs)
        c.GetType().GetMethod(method, Flags).Invoke(c, New Object() {e})
    End Sub

    ' act を実行し、その間に開いている一番上のモーダルダイアログを answer に渡し続ける
    ' 30 秒たっても残るダイアログは閉じて、テストを止めずに失敗させる
    Sub WithDialogs(ByVal act As Action, ByVal answer As Action(Of Form))
        ' A Windows Forms timer ticks on the UI thread, so it keeps running inside the message
        ' loop of a modal dialog opened by act.
        Dim t As New Timer With {.Interval = 100}
        Dim deadline As Date = Now.AddSeconds(30)
        AddHandler t.Tick, Sub()
                               ' The last visible modal form in OpenForms is the most recently
                               ' opened, i.e. the innermost nested dialog.
                               Dim top As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
                               If top Is Nothing Then Return
                               If Now > deadline Then top.Close() Else answer(top)
                           End Sub
        t.Start()
        Try
            act()
        Finally
            ' Stopping in Finally keeps the timer from answering dialogs after act ends, even if
            ' act throws.
            t.Stop()
        End Try
    End Sub

    ' メッセージボックス(Mono の MessageBoxForm)なら、その文を返して閉じる
    Function CloseMessage(ByVal box As Form) As String
        ' Only Mono's message box has this field; other dialogs return Nothing and stay open.
        Dim text As FieldInfo = box.GetType().GetField("msgbox_text", Flags)
        If text Is Nothing Then Return Nothing
        box.Close()
        Return CStr(text.GetValue(box))
    End Function
End Module
