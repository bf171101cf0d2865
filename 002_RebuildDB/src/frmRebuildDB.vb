' Shows the start screen of the rebuild. Start hides this form and shows frmRebuildMain modally;
' the shared result code then decides whether this form closes, disables Start or stays open.
' Closing is gated by bFinished, so the window closes only through the exit button or result code
' 1, and the system-menu Close item is removed. Each completed close launches the subject's
' application with the noupdate argument. On load, the 2010 row of YearSelect is read into
' pv_strctEnabled.
Option Strict On
Option Explicit On
Public Class frmRebuildDB
    Inherits System.Windows.Forms.Form
#Region "Windows フォーム デザイナーで必要です。"
    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        'ｽﾀｰﾄメニューのX(CLOSE)を削除する
        Dim hMenu As IntPtr = GetSystemMenu(Me.Handle, 0)
        ' Removes Close from the window's system menu; FormClosing still cancels any close not
        ' preceded by setting bFinished.
        RemoveMenu(hMenu, SC_CLOSE, MF_BYCOMMAND)

    End Sub
#End Region

#Region "メンバー変数"
    ''' <summary>
    ''' Set only just before an intended Close; while it is False, FormClosing cancels every close
    ''' request.
    ''' </summary>
    Private bFinished As Boolean = False

    ''' <summary>
    ''' 年度ごとの選択状態（科目DBのYearSelectの[Select]）
    ''' </summary>
    Private Structure EnabledYear
        Public b2010 As Boolean
    End Structure
    ''' <summary>
    ''' b2010 stays False unless a 2010 row is read.
    ''' </summary>
    Private pv_strctEnabled As EnabledYear
#End Region

#Region "システムメニューのCLOSE削除"
    Private Declare Function GetSystemMenu Lib "USER32.DLL" (ByVal hWnd As IntPtr, ByVal bRevert As Integer) As IntPtr
    Private Declare Function RemoveMenu Lib "USER32.DLL" (ByVal hMenu As IntPtr, ByVal nPosition As Integer, ByVal wFlags As Integer) As Integer

    Private Shared SC_CLOSE As Integer = &HF060
    Private Shared MF_BYCOMMAND As Integer = &H0
#End Region

#Region "フォームイベント処理（残りはコントロールのプロパティから参照）"
    '**************************************************
    ' 処理概要  ：フォーム閉じた後のイベント処理
    ' 返値      ：なし
    ' 機能説明  ：
    ' 備考      ：
    '**************************************************
    Private Sub frmRebuildDB_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim strSchoolApp As String = ""

        Try
            ' Install directory, then whatever IsAppendSeparator returns for it, then Xam10 plus
            ' the code plus _S.exe; code B gives Xam10B_S.exe. A failed start only shows a
            ' warning.
            strSchoolApp = mdlCommon.strctMySubject.sInitInstallDir _
                         & mdlCommon.IsAppendSeparator(mdlCommon.strctMySubject.sInitInstallDir) _
                         & "Xam10" & mdlRebuildDB.pb_csSubjectCode & "_S.exe"
            Process.Start(strSchoolApp, "noupdate")
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Xam2010が起動できません", "エラー", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
        End Try
    End Sub

    '**************************************************
    ' 処理概要  ：フォームの閉じる前に発生（キャンセル処理）
    ' 返値      ：なし
    ' 機能説明  ：
    ' 備考      ：
    '**************************************************
    Private Sub frmRebuildDB_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If bFinished = True Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If
    End Sub


    '**************************************************
    ' 処理概要  ：閉じるボタン押下時
    ' 返値      ：なし
    ' 機能説明  ：
    ' 備考      ：
    '**************************************************
    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        bFinished = True
        Me.Close()
    End Sub

    '**************************************************
    ' 処理概要  ：開始ボタン押下時
    ' 返値      ：なし
    ' 機能説明  ：
    ' 備考      ：
    '**************************************************
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        Dim oForm As frmRebuildMain


        ' Hidden while the modal rebuild form runs; DoEvents lets the hide and the later re-show
        ' repaint before the blocking calls.
        Me.Visible = False
        Application.DoEvents()

        oForm = New frmRebuildMain()
        oForm.ShowDialog()
        oForm.Dispose()
        Me.Visible = True
        Application.DoEvents()

        ' A value of 1 closes this form and so launches the application; 3 disables Start so the
        ' rebuild cannot be retried; any other value, including the 0 set on load, leaves the form
        ' open.
        Select Case pb_nResultCode
            Case 1 '再構築終了
                bFinished = True
                Me.Close()
            Case 3 'エラー
                btnGo.Enabled = False
        End Select

    End Sub

    '**************************************************
    ' 処理概要  ：フォームのコントロール初期化
    ' 返値      ：なし
    ' 機能説明  ：
    ' 備考      ：
    '**************************************************
    Private Sub frmRebuildDB_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '結果コードの初期化
        pb_nResultCode = 0

        Me.Show()

        '研修編集年度未設定の場合、画面表示処理を行わない
        If SetYear_Of_Enabled() And pv_strctEnabled.b2010 Then
            Exit Sub
        End If


    End Sub

    '**************************************************
    ' 処理概要  ：年度の選択状態取得
    ' 返値      ：True=取得できた、False=取得できなかった
    ' 機能説明  ：科目DBのYearSelectから2010年度の[Select]を pv_strctEnabled に設定する
    ' 備考      ：
    '**************************************************
    Private Function SetYear_Of_Enabled() As Boolean
        Dim conDB As New OleDb.OleDbConnection
        Dim dsYearSelect As New DataSet

        Try
            conDB.ConnectionString = CreateDBConnStr()
            Dim daYearSelect As New OleDb.OleDbDataAdapter("SELECT Year, [Select] FROM YearSelect", conDB)
            daYearSelect.Fill(dsYearSelect, "t_YearSelect")
            ' Fill opens and closes the connection itself. With no 2010 row, b2010 keeps its value
            ' and True is still returned; with several rows the last wins; a null Select makes
            ' CBool throw, giving False.
            For Each drYear As DataRow In dsYearSelect.Tables("t_YearSelect").Select("Year = 2010")
                pv_strctEnabled.b2010 = CBool(drYear("Select"))
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region
End Class
