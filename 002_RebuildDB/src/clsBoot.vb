' Starts the rebuild tool. It records the running Windows platform in a shared value and checks
' the single command-line parameter, taking the subject code from its last character. It then uses
' named system-wide mutexes to refuse to start while the subject's application, a web update or
' another copy of this tool is running. The first two mutexes are only probed and released at
' once. The third is kept in a shared field for the whole life of the form, so later copies find
' it taken.
Option Strict On
Option Explicit On
Imports System.Threading
Public Class clsBoot

#Region "モジュール変数"
    ''' <summary>
    ''' Owned from a successful WaitOne until Application.Run returns, so a second copy fails its
    ''' own zero-timeout wait.
    ''' </summary>
    Private Shared mutexObject As Mutex
#End Region

#Region "メインルーチン"
    '**************************************************
    ' 処理概要  ：main
    ' 返値      ：なし
    ' 機能説明  ：
    ' 備考      ：
    '**************************************************
    <STAThread()> Public Shared Sub main()
        Dim csArgs() As String
        Dim wfcTempMutex As Mutex
        Dim wForm1 As frmRebuildDB
        Dim oSystemInfo As OperatingSystem

        '＊実行パラメータ１個
        '1:アプリケーションタイトルコード

        csArgs = Environment.GetCommandLineArgs

        'OSの取得
        oSystemInfo = Environment.OSVersion

        ' Starts as OTHER, and only the major/minor pairs listed below replace it, so for example
        ' Win32NT 6.2 stays OTHER.
        pb_enumWindowsPlatformID = WindowsPlatformID.OTHER
        Select Case oSystemInfo.Platform
            Case System.PlatformID.Win32NT
                If oSystemInfo.Version.Major = 4 Then
                    pb_enumWindowsPlatformID = WindowsPlatformID.WINDOWS_NT4
                ElseIf oSystemInfo.Version.Major = 5 Then
                    Select Case oSystemInfo.Version.Minor
                        Case 0
                            pb_enumWindowsPlatformID = WindowsPlatformID.WINDOWS_2000
                        Case 1
                            pb_enumWindowsPlatformID = WindowsPlatformID.WINDOWS_XP
                        Case 2
                            pb_enumWindowsPlatformID = WindowsPlatformID.WINDOWS_SERVER2003
                    End Select
                ElseIf oSystemInfo.Version.Major = 6 Then
                    Select Case oSystemInfo.Version.Minor
                        Case 0
                            pb_enumWindowsPlatformID = WindowsPlatformID.WINDOWS_VISTA
                        Case 1
                            pb_enumWindowsPlatformID = WindowsPlatformID.WINDOWS_7
                    End Select
                End If

            Case PlatformID.Win32Windows
                If oSystemInfo.Version.Major = 4 Then
                    Select Case oSystemInfo.Version.Minor
                        Case 0
                            pb_enumWindowsPlatformID = WindowsPlatformID.WINDOWS_95
                        Case 10
                            pb_enumWindowsPlatformID = WindowsPlatformID.WINDOWS_98
                        Case 90
                            pb_enumWindowsPlatformID = WindowsPlatformID.WINDOWS_ME
                    End Select
                End If
        End Select

        ' GetCommandLineArgs puts the executable path at index 0, so an upper bound of 1 means
        ' exactly one parameter; both zero and two or more parameters stop here.
        If csArgs.GetUpperBound(0) <> 1 Then
            MsgBox("RebuildDB.exeを起動できません。", MsgBoxStyle.Critical, "エラー")
            Exit Sub
        Else
            ' The trimmed parameter must be exactly one character longer than this literal; only
            ' the lengths are compared, not the content.
            If Len("Ns5IkUasd42tRe") + 1 <> Len(Trim(csArgs(LBound(csArgs) + 1))) Then
                MsgBox("RebuildDB.exeを起動できません。", MsgBoxStyle.Critical, "エラー")
                Exit Sub
            Else
                '科目名取得
                pb_csSubjectCode = Right(Trim(csArgs(LBound(csArgs) + 1)), 1)
                ' InStr returns 0 when the code is not one of these letters, so a trailing A is
                ' rejected. Set_SubjectCode runs only for accepted codes, before strctMySubject is
                ' used in the messages below.
                If InStr("BCEGHJMPTVWZ", pb_csSubjectCode) = 0 Then
                    MsgBox("RebuildDB.exeを起動できません。", MsgBoxStyle.Critical, "エラー")
                    Exit Sub
                End If

                '科目情報取得
                Set_SubjectCode()

            End If
        End If


        ' Xam起動中 or Web更新中チェック
        'Xam起動中チェック
        Try
            ' Created without initial ownership, under a Global name seen across sessions; a
            ' creation or access failure gets the same already-running refusal.
            wfcTempMutex = New Mutex(False, "Global\Xam2010" & pb_csSubjectCode)
        Catch exApp As System.Exception When TypeOf exApp Is System.ApplicationException OrElse TypeOf exApp Is System.UnauthorizedAccessException
            MsgBox("Xam2010" & strctMySubject.sSubjectNameJP & "の起動中はデータベース再構築を行うことができません。", MsgBoxStyle.Critical, "エラー")
            Exit Sub
        End Try
        ' A zero timeout tests without blocking. Success means no other process owns the mutex, so
        ' it is released at once; failure means it is held elsewhere.
        If wfcTempMutex.WaitOne(0, False) Then   'すぐ戻る
            wfcTempMutex.ReleaseMutex()
        Else
            MsgBox("Xam2010" & strctMySubject.sSubjectNameJP & "の起動中はデータベース再構築を行うことができません。", MsgBoxStyle.Critical, "エラー")
            Exit Sub
        End If
        wfcTempMutex.Close()

        'Web更新中チェック
        Try
            wfcTempMutex = New Mutex(False, "Global\WebUpdate")
        Catch exApp As System.Exception When TypeOf exApp Is System.ApplicationException OrElse TypeOf exApp Is System.UnauthorizedAccessException
            MsgBox("Webアップデートの起動中はデータベース再構築を行うことができません。", MsgBoxStyle.Critical, "エラー")
            Exit Sub
        End Try
        If wfcTempMutex.WaitOne(0, False) Then   'すぐ戻る
            wfcTempMutex.ReleaseMutex()
        Else
            MsgBox("Webアップデートの起動中はデータベース再構築を行うことができません。", MsgBoxStyle.Critical, "エラー")
            Exit Sub
        End If
        wfcTempMutex.Close()

        'RebuildDB.exeは同時に１つのみ起動可能
        Try
            ' Unlike the two probes above, this mutex stays owned while the form runs, which makes
            ' the tool single-instance.
            mutexObject = New Mutex(False, "Global\Xam2010RebuildDB.exe")
        Catch exApp As System.Exception When TypeOf exApp Is System.ApplicationException OrElse TypeOf exApp Is System.UnauthorizedAccessException
            MsgBox("RebuildDB.exeは２つ同時には起動できません。", MsgBoxStyle.Critical, "エラー")
            Exit Sub
        End Try
        If mutexObject.WaitOne(0, False) = True Then   'すぐ戻る
            wForm1 = New frmRebuildDB
            wForm1.Tag = ""
            System.Windows.Forms.Application.EnableVisualStyles()
            System.Windows.Forms.Application.Run(wForm1)
            wForm1.Close()
            wForm1 = Nothing
            ' Released only after the message loop ends, so the lock covers the whole session.
            mutexObject.ReleaseMutex()
        Else
            MsgBox("RebuildDB.exeは２つ同時には起動できません。", MsgBoxStyle.Critical, "エラー")
            Exit Sub
        End If
        mutexObject.Close()

    End Sub
#End Region

End Class
