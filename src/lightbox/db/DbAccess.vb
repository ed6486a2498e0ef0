Namespace lightbox.db

    ' 販売管理データベース(SQLite ファイル)へのアクセス    Mono.Data.Sqlite を使用
    Public Class DbAccess
        Implements DbInterface

        ''' <summary>
        ''' File path handed to the constructor; Connect puts it into the connection string as Data
        ''' Source.
        ''' </summary>
        Private path As String
        Private conn As SqliteConnection
        ''' <summary>
        ''' Holds the reader from the most recent successful Query; Read and GetValue work on it, so
        ''' a Query must succeed before they are called.
        ''' </summary>
        Public myReader As SqliteDataReader
        Public Property myError As String = "" Implements DbInterface.myError

        Public Sub New(ByVal path As String)
            Me.path = path
        End Sub

        ' 接続する　ファイルが無ければ作らずに False
        Public Function Connect() As Boolean Implements DbInterface.Connect
            Try
                ' FailIfMissing=True makes Open throw for a missing file rather than create an
                ' empty database, so the failure lands in myError.
                conn = New SqliteConnection("Data Source=" & path & ";FailIfMissing=True")
                conn.Open()
                Return True
            Catch ex As Exception
                myError = ex.Message
                Return False
            End Try
        End Function

        ' クエリー(SELECT)を実行して myReader に結果を置く
        Public Function Query(ByVal sql As String) As Boolean Implements DbInterface.Query
            Try
                ' Any failure, such as a missing table, is caught and kept in myError, and the
                ' method returns False.
                myReader = New SqliteCommand(sql, conn).ExecuteReader()
                Return True
            Catch ex As Exception
                myError = ex.Message
                Return False
            End Try
        End Function

        Public Function Read() As Boolean Implements DbInterface.Read
            Return myReader.Read()
        End Function

        Public Function QueryAndRead(ByVal sql As String) As Boolean Implements DbInterface.QueryAndRead
            ' AndAlso calls Read only after a successful Query, so True means the reader now sits
            ' on the first row.
            Return Query(sql) AndAlso Read()
        End Function

        ' 現在のレコードの項目を文字列で返す
        Public Function GetValue(ByVal name As String) As String Implements DbInterface.GetValue
            ' Looks the column up by name in the current row; a DBNull value becomes an empty
            ' string.
            Return myReader(name).ToString()
        End Function

        Public Sub Close() Implements DbInterface.Close
            ' The null check covers a connection on which no Query ever succeeded.
            myReader?.Close()
            conn.Close()
        End Sub

    End Class

End Namespace
