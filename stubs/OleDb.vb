'/*=========================================================================*/
' OleDb.vb
' 説明：スタブ（Windows 以外で RebuildDB に組み込む Jet / OLE DB の代替）
'       Mono の System.Data.OleDb は実装されていないため、プログラムが呼ぶメンバーだけを
'       宣言する。接続文字列の Data Source= のファイルを SQLite データベースとして開き、
'       SQL の ? にパラメータを順に結び付けて SQLite（Microsoft.Data.Sqlite）に渡す。
'/*=========================================================================*/
Option Strict On
Option Explicit On

Imports Microsoft.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend conSqlite As SqliteConnection

        Public Property ConnectionString As String = ""

        Public ReadOnly Property State As ConnectionState
            Get
                If conSqlite Is Nothing Then
                    Return ConnectionState.Closed
                End If
                Return conSqlite.State
            End Get
        End Property

        ''' <summary>
        ''' Like Jet, fails when the file does not exist instead of creating it.
        ''' </summary>
        Public Sub Open()
            ' Only Data Source is read, and its backslashes become the platform separator. The
            ' Provider keyword, which real OLE DB uses to pick the driver, is ignored here.
            Dim csbJet As New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            Dim csbSqlite As New SqliteConnectionStringBuilder With {
                .DataSource = CStr(csbJet("Data Source")).Replace("\"c, IO.Path.DirectorySeparatorChar),
                .Mode = SqliteOpenMode.ReadWrite,
                .Pooling = False}
            conSqlite = New SqliteConnection(csbSqlite.ToString())
            conSqlite.Open()
        End Sub

        Public Sub Close()
            If conSqlite IsNot Nothing Then
                conSqlite.Dispose()
                conSqlite = Nothing
            End If
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly oValues As New Collections.Generic.List(Of Object)

        Public Sub Clear()
            oValues.Clear()
        End Sub

        ''' <summary>
        ''' OLE DB binds by position, so only the value is kept.
        ''' </summary>
        Public Sub AddWithValue(ByVal sName As String, ByVal oValue As Object)
            oValues.Add(oValue)
        End Sub
    End Class

    Public Class OleDbCommand
        Public Property Connection As OleDbConnection
        Public Property CommandText As String = ""
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Function ExecuteNonQuery() As Integer
            Using cmdSqlite As SqliteCommand = CreateSqliteCommand()
                Return cmdSqlite.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' Replaces the n-th ? with @pn and binds the n-th parameter to it.
        ''' </summary>
        Friend Function CreateSqliteCommand() As SqliteCommand
            Dim cmdSqlite As SqliteCommand = Connection.conSqlite.CreateCommand()
            Dim sParts() As String = CommandText.Split("?"c)

            cmdSqlite.CommandText = sParts(0)
            For i As Integer = 1 To sParts.Length - 1
                cmdSqlite.CommandText &= "@p" & i & sParts(i)
                cmdSqlite.Parameters.AddWithValue("@p" & i, Parameters.oValues(i - 1))
            Next
            Return cmdSqlite
        End Function
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly pv_cmdSelect As OleDbCommand

        Public Sub New(ByVal sSQL As String, ByVal conDB As OleDbConnection)
            pv_cmdSelect = New OleDbCommand With {.CommandText = sSQL, .Connection = conDB}
        End Sub

        ''' <summary>
        ''' Opens a closed connection for the query and closes it again, as OLE DB does.
        ''' </summary>
        Public Function Fill(ByVal dsData As DataSet, ByVal sTableName As String) As Integer
            Dim bOpened As Boolean = pv_cmdSelect.Connection.State = ConnectionState.Closed
            Dim dtTable As DataTable = If(dsData.Tables(sTableName), dsData.Tables.Add(sTableName))

            If bOpened Then
                pv_cmdSelect.Connection.Open()
            End If
            Try
                Using cmdSqlite As SqliteCommand = pv_cmdSelect.CreateSqliteCommand()
                    Using rdrSqlite As SqliteDataReader = cmdSqlite.ExecuteReader()
                        dtTable.Load(rdrSqlite)
                    End Using
                End Using
                ' This returns the table's total row count, unlike DbDataAdapter.Fill, which
                ' returns only the rows added or refreshed by this call.
                Return dtTable.Rows.Count
            Finally
                If bOpened Then
                    pv_cmdSelect.Connection.Close()
                End If
            End Try
        End Function
    End Class

End Namespace
