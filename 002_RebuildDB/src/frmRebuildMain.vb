'/*=========================================================================*/
' frmRebuildMain.vb
' 説明：データベースの再構築時に更新時パネルを表示する
' 備考： BackgroundWorker1で処理をつかさどる
'/*=========================================================================*/
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.IO

Public Class frmRebuildMain

    'メッセージ定数
    Const MSG_REBUILDDB_FINISH As String = "データベース再構築の最終処理を行っています…"
    Const MSG_REBUILDDB_DONE As String = "データベース再構築が終了しました"
    Const MSG_REBUILDDB_CANCEL As String = "データベース再構築がキャンセルされました"
    Const MSG_REBUILDDB_ERROR As String = "データベース再構築でエラーが発生しました"
    ''' <summary>
    ''' Set to True only when the button reading 閉じる is clicked; until then FormClosing refuses
    ''' every close, including the close box.
    ''' </summary>
    Dim bFinished As Boolean = False '中止ボタンを押したかどうか

    'DB関連
    Dim pv_conMaster As New OleDbConnection
    Dim pv_cmdDB As New OleDbCommand
    Dim pv_daMainIndex As OleDbDataAdapter
    ''' <summary>
    ''' Holds table t_MainIndex with the DaimonNo of each row for NendoCode 2010; DoWork walks it by
    ''' index.
    ''' </summary>
    Dim pv_dsMainIndex As New DataSet
    ''' <summary>
    ''' Row count of t_MainIndex: the loop bound in DoWork and the value that marks the last
    ''' progress report.
    ''' </summary>
    Dim pv_iRowTotal As Integer

    '======================================================
    ' 関数名 : Private Sub frmRebuildMain_FormClosing
    ' 機能 　: フォームを閉じようとしている場合、
    '          データベース再構築が終了していなければ
    '          閉じることをキャンセルする
    ' 引数　　: System.Object
    '           System.Windows.Forms.FormClosingEventArgs
    ' 返値　　: なし
    '======================================================
    Private Sub frmRebuildMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If bFinished = True Then '中止ボタンが押されていれば
            e.Cancel = False '閉じる
        Else
            e.Cancel = True '閉じない
        End If
    End Sub

    '======================================================
    ' 関数名 : Private Sub frmRebuildMain_Load
    ' 機能 　: データベース再構築処理へ
    ' 引数　　: System.Object
    '           System.System.EventArgs
    ' 返値　　: なし
    '======================================================
    Private Sub frmRebuildMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Shows the form and pumps messages so it is painted with the wait cursor before the
        ' rebuild starts from inside Load.
        Me.Show()
        Cursor = Cursors.WaitCursor
        Application.DoEvents()

        Rebuild()
    End Sub

    '======================================================
    ' 関数名 : Private Function Rebuild() As Boolean
    ' 機能 　: BackgroundWorker1の処理前準備と処理呼出
    ' 戻り　 : True/False
    '======================================================
    Private Function Rebuild() As Boolean
        Dim bRet As Boolean
        bRet = False

        ' Any failure before the worker starts lands in the Catch, which leaves the button reading
        ' 閉じる so it only closes the form.
        Try
            'マスター用DBへのパスを設定
            pb_sIndexFilePath = strctMySubject.sDatabaseDir & IsAppendSeparator(strctMySubject.sDatabaseDir) & "IndexTbl_" & pb_csSubjectCode & ".mdb"
            'コネクション設定
            pv_conMaster.ConnectionString = CreateMasterDBConnStr()
            'SQL設定
            Dim strSQL As String = "SELECT DaimonNo FROM MainIndex WHERE NendoCode = 2010"
            'アダプタ作成
            pv_daMainIndex = New OleDbDataAdapter(strSQL, pv_conMaster)
            ' Fill opens the closed connection itself and closes it again, so the rows are read
            ' before the explicit Open below.
            pv_daMainIndex.Fill(pv_dsMainIndex, "t_MainIndex")

            '繰り返し回数Max数設定
            pv_iRowTotal = pv_dsMainIndex.Tables("t_MainIndex").Rows.Count

            'コネクションを開く
            pv_conMaster.Close()
            ' The connection stays open for DoWork, whose UPDATEs run on the worker thread through
            ' pv_cmdDB.
            pv_conMaster.Open()
            pv_cmdDB.Connection = pv_conMaster

            With ProgressBar1
                .Minimum = 0
                ' The bar is scaled to the row count plus 5 percent so the row loop ends short of
                ' full; for example 100 rows give a maximum of 105.
                .Maximum = CInt(pv_iRowTotal * 1.05)
            End With

            With BackgroundWorker1
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
                .RunWorkerAsync()
            End With

            bRet = True

        Catch ex As Exception
            If BackgroundWorker1.IsBusy Then
                BackgroundWorker1.CancelAsync()
            End If

            'DBが接続中なら閉じる
            If pv_conMaster.State <> ConnectionState.Closed Then
                pv_conMaster.Close()
            End If

            Cursor = Cursors.Default
            MessageBox.Show("frmRebuildMain:Rebuild：" & CStr(Err.Number) & vbCrLf & Err.Description, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            pb_nResultCode = 3
            lblMessage.Text = MSG_REBUILDDB_ERROR
            btnStop.Text = "閉じる"
        End Try

        ' Reached on both paths: while the worker runs the button cancels, and after an error it
        ' closes the form.
        Cursor = Cursors.AppStarting
        btnStop.Enabled = True
        Application.DoEvents()

        Return bRet
    End Function

    '======================================================
    ' 関数名 : Private Sub BackgroundWorker1_DoWork
    ' 引数　　: sender As System.Object
    '           e As System.ComponentModel.DoWorkEventArgs
    ' 返値　　: なし
    '======================================================
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim bw As BackgroundWorker = CType(sender, BackgroundWorker)
        Dim i As Integer
        Dim csPathA As String
        Dim csPathQ As String
        Dim csDaimonNo As String
        Dim csFilePath As String

        ' One UPDATE per row with no transaction, so rows already updated keep their flags if a
        ' later row fails or the run is cancelled.
        For i = 0 To pv_iRowTotal - 1
            Try
                '設問コード取得
                csDaimonNo = CStr(pv_dsMainIndex.Tables("t_MainIndex").Rows(i)("DaimonNo"))

                '設問と回答へのパス設定
                If strctMySubject.sInitWpApp.ToLower = "word" Then
                    ' The first four characters of DaimonNo name the subfolder, e.g. ABCD01 gives
                    ' ...\Word\ABCD\ABCD01.DOC and ABCD01a.DOC; a shorter DaimonNo throws and ends
                    ' the run as an error.
                    csFilePath = strctMySubject.sDataDir(10) & "\Word\" & csDaimonNo.Substring(0, 4) & "\" & csDaimonNo
                    csPathA = csFilePath & "a.DOC" '回答ファイルパス
                    csPathQ = csFilePath & ".DOC" '設問ファイルパス
                Else
                    csFilePath = strctMySubject.sDataDir(10) & "\Ichitaro\" & csDaimonNo.Substring(0, 4) & "\" & csDaimonNo
                    csPathA = csFilePath & "a.JTD" '回答ファイルパス
                    csPathQ = csFilePath & ".JTD" '設問ファイルパス
                End If

                'インデックスフィールドにファイル有無フラグ挿入
                pv_cmdDB.CommandText = "UPDATE MainIndex SET DocExistCode = " & File.Exists(csPathQ) _
                                                & ", AnsExistCode = " & File.Exists(csPathA) _
                                                & " WHERE DaimonNo = ?"
                ' The command is reused every row, so old parameters are cleared; OleDb binds the
                ' ? by position, while the existence flags go into the SQL text as True or False.
                pv_cmdDB.Parameters.Clear()
                pv_cmdDB.Parameters.AddWithValue("DaimonNo", csDaimonNo)
                pv_cmdDB.ExecuteNonQuery()

            Catch ex As Exception
                'DBが接続中なら閉じる
                If pv_conMaster.State <> ConnectionState.Closed Then
                    pv_conMaster.Close()
                End If

                ' A failing row stops the whole loop; this text differs from the done message, so
                ' RunWorkerCompleted sets result code 3.
                e.Result = MSG_REBUILDDB_ERROR
                Exit Sub
            End Try

            ' Cancellation is checked only after a row is written, so a cancel request stops at
            ' the next row boundary.
            If bw.CancellationPending Then
                pv_conMaster.Close()
                e.Cancel = True
                Exit Sub
            Else
                ' The row index is sent as the progress value, not a percentage; ProgressChanged
                ' puts it straight into the bar, whose maximum is at least the row count.
                bw.ReportProgress(i)
            End If
        Next

        pv_conMaster.Close()
        ' After the For loop i equals pv_iRowTotal, so this report makes ProgressChanged show the
        ' finishing message; with zero rows it reports 0, which also matches.
        bw.ReportProgress(i) 'オーバーフロー対策

        Try
            'ユーザー用DBへコピー
            pv_conMaster.ConnectionString = CreateDBConnStr()
            pv_conMaster.Open()

            With pv_cmdDB
                .Connection = pv_conMaster
                .CommandText = "UPDATE YearSelect SET [Select] = False WHERE Year = 2010"
                .Parameters.Clear()
                .ExecuteNonQuery()
            End With

            pv_conMaster.Close()
            Call CopyMDB_MasterToUser(False)
        Catch ex As Exception
            'DBが接続中なら閉じる
            If pv_conMaster.State <> ConnectionState.Closed Then
                pv_conMaster.Close()
            End If

            e.Result = MSG_REBUILDDB_ERROR
            Exit Sub
        End Try

        e.Result = MSG_REBUILDDB_DONE
    End Sub

    '======================================================
    ' 関数名 : Private Sub BackgroundWorker1_ProgressChanged
    ' 機能 　: レポーティングされたンテキスト表示
    ' 引数　　: sender As System.Object
    '           e As System.ComponentModel.ProgressChangedEventArgs
    ' 返値　　: なし
    '======================================================
    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
        If e.ProgressPercentage = pv_iRowTotal Then
            lblMessage.Text = MSG_REBUILDDB_FINISH
        End If
    End Sub

    '======================================================
    'Sub　　　：BackgroundWorker1_RunWorkerCompleted
    '機能　　　：ＤＢ再構築結果を表示する
    '戻り　　　：なし
    '======================================================
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, _
                                          ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        btnStop.Enabled = True
        Application.DoEvents()

        ' The cancelled branch never reads e.Result, which would throw here; the bar is reset and
        ' the result code is 2.
        If e.Cancelled Then
            pb_nResultCode = 2
            ProgressBar1.Value = ProgressBar1.Minimum
            lblMessage.Text = MSG_REBUILDDB_CANCEL
        Else
            lblMessage.Text = e.Result.ToString

            ' Success is decided by comparing the shown text with the done message: code 1 and a
            ' full bar, anything else is code 3.
            If lblMessage.Text = MSG_REBUILDDB_DONE Then
                pb_nResultCode = 1
                ProgressBar1.Value = ProgressBar1.Maximum
            Else
                pb_nResultCode = 3
            End If
        End If

        btnStop.Text = "閉じる"
        Cursor = Cursors.Default
    End Sub

    '======================================================
    ' 関数名 : Private Sub btnStop_Click
    ' 機能 　: 中止ボタンが押されたとき、
    '          BackgroundWorker1の処理を停止する
    ' 引数　　: sender As System.Object
    '           e As System.EventArgs
    ' 返値　　: なし
    '======================================================
    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        ' The button text is the state: 閉じる means the work has ended, anything else means a click
        ' asks to cancel.
        If btnStop.Text = "閉じる" Then
            Dim strTempFile As String
            ' The marker file in the Update folder under the database directory is removed before
            ' the form closes.
            strTempFile = strctMySubject.sDatabaseDir & IsAppendSeparator(strctMySubject.sDatabaseDir) & "Update\___$$$BootRebuild$$$___.$$$"
            '更新防止ファイルが存在する場合は削除する
            If My.Computer.FileSystem.FileExists(strTempFile) Then
                My.Computer.FileSystem.DeleteFile(strTempFile)
            End If
            bFinished = True
            Me.Close()
        Else
            ' CancelAsync only sets CancellationPending; RunWorkerCompleted re-enables the button,
            ' so repeated cancel requests are blocked meanwhile.
            btnStop.Enabled = False
            BackgroundWorker1.CancelAsync()
        End If

    End Sub

End Class
