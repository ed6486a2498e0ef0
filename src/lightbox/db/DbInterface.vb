Namespace lightbox.db

    ' データベースへの接続・検索・読込を行うインターフェース
    Public Interface DbInterface
        Property myError As String                              ' 最後に発生したエラーのメッセージ
        ''' <summary>
        ''' Failures are reported as False, with the message left in myError; Read and GetValue act
        ''' on the result of the last Query.
        ''' </summary>
        Function Connect() As Boolean
        Function Query(ByVal sql As String) As Boolean
        Function Read() As Boolean
        Function QueryAndRead(ByVal sql As String) As Boolean
        Function GetValue(ByVal name As String) As String
        Sub Close()
    End Interface

End Namespace
