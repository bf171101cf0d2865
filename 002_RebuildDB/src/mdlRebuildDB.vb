'/*=========================================================================*/
'mdlRebuildDB
'説明：ブートタイトルからのデータベース再構築の際に実行されるモジュール
'      全データに設問、回答ファイルが存在するか検索し、IndexをＤＢに受け渡す
'/*=========================================================================*/
Option Strict On
Option Explicit On

Module mdlRebuildDB

    ''' <summary>
    ''' Set to 1 on success, 2 on cancel and 3 on error by frmRebuildMain.
    ''' </summary>
    Public pb_nResultCode As Integer 'データベース再構築結果
    Public pb_csSubjectCode As String = "" '科目コード

End Module
