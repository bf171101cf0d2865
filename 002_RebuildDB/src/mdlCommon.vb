'/*=========================================================================*/
'mdlCommon
'説明：各画面から共通で使用する科目情報、パス、接続文字列のモジュール
'      科目情報はRebuildDB.exeと同じフォルダの Subject_<科目コード>.xml から取得する
'/*=========================================================================*/
Option Strict On
Option Explicit On

''' <summary>
''' Holds the process-wide state that the other screens share (the OS kind, the subject settings and
''' the master index path), plus helpers that turn that state into Jet connection strings and
''' database paths. Set_SubjectCode must run after pb_csSubjectCode is set and before
''' CreateDBConnStr or CopyMDB_MasterToUser, because both build their paths from
''' strctMySubject.sDatabaseDir. CreateMasterDBConnStr and CopyMDB_MasterToUser also read
''' pb_sIndexFilePath, so it must be set before they are called. Every folder-and-file join goes
''' through IsAppendSeparator, so a folder gives exactly one separator whether or not it already
''' ends in a backslash.
''' </summary>
Module mdlCommon

    ''' <summary>
    ''' OSの種類（clsBootが起動時に設定する）
    ''' </summary>
    Public Enum WindowsPlatformID
        OTHER
        WINDOWS_95
        WINDOWS_98
        WINDOWS_ME
        WINDOWS_NT4
        WINDOWS_2000
        WINDOWS_XP
        WINDOWS_SERVER2003
        WINDOWS_VISTA
        WINDOWS_7
    End Enum

    ''' <summary>
    ''' 科目情報
    ''' </summary>
    Public Structure SubjectInfo
        Public sSubjectNameJP As String '科目名
        Public sInitInstallDir As String 'インストールフォルダ
        Public sInitWpApp As String 'ワープロ（"word" またはその他）
        Public sDatabaseDir As String 'データベースフォルダ
        ''' <summary>
        ''' 年度別データフォルダ（添字 = 年度 - 2000）
        ''' </summary>
        Public sDataDir() As String
    End Structure

    Public pb_enumWindowsPlatformID As WindowsPlatformID 'OSの種類
    Public strctMySubject As SubjectInfo '科目情報
    Public pb_sIndexFilePath As String = "" 'マスターインデックスDBのパス

    '**************************************************
    ' 処理概要  ：科目情報取得
    ' 返値      ：なし
    ' 機能説明  ：Subject_<科目コード>.xml の Subject 要素の属性を strctMySubject に設定する
    ' 備考      ：
    '**************************************************
    Public Sub Set_SubjectCode()
        Dim dsSetting As New DataSet
        Dim drSubject As DataRow

        ' The XML is looked up beside the assembly that holds this module, not in the working
        ' directory. ReadXml throws if the file is missing, Rows(0) throws if no Subject element
        ' was read, and only the first Subject element is used.
        dsSetting.ReadXml(IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), _
                                          "Subject_" & pb_csSubjectCode & ".xml"))
        drSubject = dsSetting.Tables("Subject").Rows(0)

        With strctMySubject
            ' A missing attribute makes the column lookup or the CStr of a null value throw, and
            ' the exception goes to the caller.
            .sSubjectNameJP = CStr(drSubject("SubjectNameJP"))
            .sInitInstallDir = CStr(drSubject("InstallDir"))
            .sInitWpApp = CStr(drSubject("WpApp"))
            .sDatabaseDir = CStr(drSubject("DatabaseDir"))
            ' ReDim gives indexes 0 to 10, so 2010 maps to index 10 (2010 - 2000). Only that entry
            ' is filled and the others stay Nothing.
            ReDim .sDataDir(10)
            .sDataDir(10) = CStr(drSubject("DataDir2010"))
        End With
    End Sub

    '**************************************************
    ' 処理概要  ：フォルダとファイル名の間の区切り文字
    ' 返値      ："\"、フォルダが既に"\"で終わる場合は""
    ' 機能説明  ：
    ' 備考      ：
    '**************************************************
    Public Function IsAppendSeparator(ByVal sPath As String) As String
        ' For example, "C:\Db\" gives "" and "C:\Db" gives "\". Only a backslash counts, so a
        ' folder ending in "/" still gets "\".
        If sPath.EndsWith("\") Then
            Return ""
        End If
        Return "\"
    End Function

    '**************************************************
    ' 処理概要  ：マスターインデックスDB（pb_sIndexFilePath）の接続文字列
    ' 返値      ：接続文字列
    '**************************************************
    Public Function CreateMasterDBConnStr() As String
        Return CreateConnStr(pb_sIndexFilePath)
    End Function

    '**************************************************
    ' 処理概要  ：科目DB（Xam10<科目コード>.mdb）の接続文字列
    ' 返値      ：接続文字列
    '**************************************************
    Public Function CreateDBConnStr() As String
        ' With sDatabaseDir "C:\Db" and subject code B, this gives Data Source=C:\Db\Xam10B.mdb.
        Return CreateConnStr(strctMySubject.sDatabaseDir & IsAppendSeparator(strctMySubject.sDatabaseDir) & "Xam10" & pb_csSubjectCode & ".mdb")
    End Function

    Private Function CreateConnStr(ByVal sFilePath As String) As String
        ' Both connection strings use the Jet 4.0 OLE DB provider with only Data Source set, and
        ' the path is inserted as it is.
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sFilePath
    End Function

    '**************************************************
    ' 処理概要  ：マスターインデックスDBをユーザー用DB（User\IndexTbl_<科目コード>.mdb）へコピー
    ' 返値      ：なし
    ' 機能説明  ：
    ' 備考      ：bShowError = True なら失敗をメッセージで表示、False なら呼出元へ例外を投げる
    '**************************************************
    Public Sub CopyMDB_MasterToUser(ByVal bShowError As Boolean)
        Try
            ' Overwrite is True, so an existing user copy is replaced. File.Copy creates no
            ' folders, so the User subfolder must already exist.
            IO.File.Copy(pb_sIndexFilePath, strctMySubject.sDatabaseDir & IsAppendSeparator(strctMySubject.sDatabaseDir) _
                         & "User\IndexTbl_" & pb_csSubjectCode & ".mdb", True)
        Catch ex As Exception
            If Not bShowError Then
                ' Throw with no argument rethrows with the original stack trace. When bShowError
                ' is True, the error is only shown and the sub returns normally, so the caller
                ' cannot tell from the call that the copy failed.
                Throw
            End If
            MsgBox("データベースのコピーに失敗しました。" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "エラー")
        End Try
    End Sub

End Module
