Option Strict On
Option Explicit On

Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Threading.Tasks
Imports Microsoft.Data.Sqlite
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The launcher and the rebuild on a sample install (stubs/sample_install.py) in a temporary folder,
''' with the forms on an STA thread as clsBoot runs them.
''' </summary>
Public Class RebuildTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own random folder and a
    ''' fresh sample install, and Dispose deletes it.
    ''' </summary>
    Private ReadOnly pv_sRoot As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly pv_sMaster As String
    Private pv_frmLauncher As frmRebuildDB
    Private pv_tskLauncher As Task
    Private pv_arGo As IAsyncResult

    Public Sub New()
        ' The script is given the root folder and the folder of frmRebuildDB's assembly, and it is
        ' waited for so that the install exists before Set_SubjectCode reads the subject XML.
        Using prcSample As Process = Process.Start(New ProcessStartInfo("python3", _
                String.Format("""{0}"" ""{1}"" ""{2}""", Path.Combine(StubsDir(), "sample_install.py"), pv_sRoot, _
                              Path.GetDirectoryName(GetType(frmRebuildDB).Assembly.Location))) With {.UseShellExecute = False})
            prcSample.WaitForExit()
        End Using
        ' pb_csSubjectCode and strctMySubject are module-wide. They are reset here for each test,
        ' so a change such as the Ichitaro word processor does not carry over, and tests run one
        ' at a time under DisableTestParallelization.
        pb_csSubjectCode = "B"
        Set_SubjectCode()
        pv_sMaster = Path.Combine(pv_sRoot, "Database", "IndexTbl_B.mdb")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(pv_sRoot, True)
    End Sub

    ''' <summary>
    ''' CallerFilePath supplies this source file's path at compile time, so
    ''' .../002_RebuildDB/tests/RebuildTests.vb gives .../002_RebuildDB/tests/../../stubs, whatever
    ''' the working directory is.
    ''' </summary>
    Private Shared Function StubsDir(<CallerFilePath> Optional ByVal sSource As String = "") As String
        Return Path.Combine(Path.GetDirectoryName(sSource), "..", "..", "stubs")
    End Function

    ''' <summary>
    ''' Application.Run blocks the forms thread until the launcher closes, so pv_tskLauncher ends
    ''' only then. Shown lets the test thread wait until the form handles messages before it calls
    ''' Invoke on it.
    ''' </summary>
    Private Sub StartLauncher()
        Dim evtShown As New ManualResetEventSlim()
        pv_tskLauncher = RunOnFormsThread(Sub()
                                              pv_frmLauncher = New frmRebuildDB
                                              AddHandler pv_frmLauncher.Shown, Sub() evtShown.Set()
                                              Application.Run(pv_frmLauncher)
                                          End Sub)
        Assert.True(evtShown.Wait(20000))
    End Sub

    ''' <summary>
    ''' Reads until the value is there, for up to 20 seconds.
    ''' </summary>
    Private Shared Function Poll(Of T As Class)(ByVal fnRead As Func(Of T)) As T
        ' 400 tries 50 ms apart give the 20 seconds. Nothing means "not yet", so a read must
        ' return Nothing rather than throw while the value is missing.
        For i As Integer = 1 To 400
            Dim oValue As T = fnRead()
            If oValue IsNot Nothing Then
                Return oValue
            End If
            Thread.Sleep(50)
        Next
        Throw New TimeoutException()
    End Function

    Private Function RebuildDialog(ByVal sButtonText As String) As frmRebuildMain
        ' OpenForms is read on the launcher's thread through Invoke. A dialog matches only while
        ' its stop button is enabled and shows the given text, so 中止 finds it while the rebuild
        ' runs and 閉じる finds it afterwards.
        Return Poll(Function() CType(pv_frmLauncher.Invoke(Function() Application.OpenForms.OfType(Of frmRebuildMain)() _
                        .FirstOrDefault(Function(f) f.btnStop.Enabled AndAlso f.btnStop.Text = sButtonText)), frmRebuildMain))
    End Function

    ''' <summary>
    ''' Opens the launcher and clicks 開始, whose click ends when the rebuild dialog has closed.
    ''' </summary>
    Private Sub ClickGo()
        StartLauncher()
        ' BeginInvoke is used because the click blocks until the rebuild dialog closes, and the
        ' test thread must stay free to drive that dialog. pv_arGo is waited on in
        ' CloseRebuildDialog.
        pv_arGo = pv_frmLauncher.BeginInvoke(New MethodInvoker(AddressOf pv_frmLauncher.btnGo.PerformClick))
    End Sub

    ''' <summary>
    ''' Clicks 閉じる once the rebuild has ended, waits for the end of the click on 開始 and returns
    ''' the rebuild dialog's message.
    ''' </summary>
    Private Function CloseRebuildDialog() As String
        Dim frmMain As frmRebuildMain = RebuildDialog("閉じる")
        ' The message is taken before the click, because clicking 閉じる closes the dialog.
        Dim sMessage As String = frmMain.lblMessage.Text
        frmMain.Invoke(New MethodInvoker(AddressOf frmMain.btnStop.PerformClick))
        Assert.True(pv_arGo.AsyncWaitHandle.WaitOne(20000))
        Return sMessage
    End Function

    Private Sub ClickExit()
        pv_frmLauncher.Invoke(New MethodInvoker(AddressOf pv_frmLauncher.btnExit.PerformClick))
    End Sub

    ''' <summary>
    ''' Waits until the launcher has closed and the main program's stand-in has logged its start.
    ''' </summary>
    Private Function MainProgramStarted() As String
        Dim sLog As String = Path.Combine(pv_sRoot, "Install", "started.log")
        ' The task ends once Application.Run returns. The log can appear later, so it is polled
        ' until it has text.
        Assert.True(pv_tskLauncher.Wait(20000))
        Return Poll(Function() If(File.Exists(sLog) AndAlso File.ReadAllText(sLog) <> "", File.ReadAllText(sLog).Trim(), Nothing))
    End Function

    Private Function Query(ByVal sFile As String, ByVal sSQL As String) As String
        ' Pooling=False makes disposal release the file, so a pooled connection does not hold it
        ' open against the program's own access or the folder delete in Dispose.
        Using conDB As New SqliteConnection("Pooling=False;Data Source=" & sFile)
            conDB.Open()
            Using cmdDB As SqliteCommand = conDB.CreateCommand()
                cmdDB.CommandText = sSQL
                Using rdrDB As SqliteDataReader = cmdDB.ExecuteReader()
                    Dim sRows As New List(Of String)
                    While rdrDB.Read()
                        ' Columns are joined by commas and rows by spaces. For example, rows
                        ' (2009,1) and (2010,0) give "2009,1 2010,0".
                        sRows.Add(String.Join(",", Enumerable.Range(0, rdrDB.FieldCount).Select(Function(n) CStr(rdrDB.GetValue(n)))))
                    End While
                    Return String.Join(" ", sRows)
                End Using
            End Using
        End Using
    End Function

    Private Function Flags() As String
        ' Rows are ordered by DaimonNo so the joined string can be compared with a fixed expected
        ' value.
        Return Query(pv_sMaster, "SELECT DaimonNo, DocExistCode, AnsExistCode FROM MainIndex ORDER BY DaimonNo")
    End Function

    Private Function YearSelect() As String
        Return Query(Path.Combine(pv_sRoot, "Database", "Xam10B.mdb"), "SELECT Year, [Select] FROM YearSelect ORDER BY Year")
    End Function

    <Fact>
    Public Sub RebuildSetsTheFlagsFromTheWordFilesTurns2010OffAndCopiesTheIndexToTheUser()
        ClickGo()
        Assert.Equal("データベース再構築が終了しました", CloseRebuildDialog())

        Assert.Equal("Xam10B_S.exe noupdate", MainProgramStarted())
        ' Across these tests, pb_nResultCode is expected to be 1 after a finished rebuild, 2 after
        ' a cancel and 3 after an error.
        Assert.Equal(1, pb_nResultCode)
        Assert.Equal("0901001,1,1 1001001,1,1 1001002,1,0 1002001,0,0", Flags())
        ' A finished rebuild is expected to set 2010 to 0, while the cancel test expects 2010 to
        ' stay 1.
        Assert.Equal("2009,1 2010,0", YearSelect())
        Assert.Equal(File.ReadAllBytes(pv_sMaster), File.ReadAllBytes(Path.Combine(pv_sRoot, "Database", "User", "IndexTbl_B.mdb")))
    End Sub

    <Fact>
    Public Sub RebuildWithAnotherWordProcessorLooksForTheIchitaroFiles()
        ' This is set after the constructor's Set_SubjectCode, so it overrides the value from the
        ' subject XML for this test only.
        strctMySubject.sInitWpApp = "Ichitaro"
        ' The folder is named by the first four digits of the DaimonNo, 1002 for 1002001.
        Directory.CreateDirectory(Path.Combine(pv_sRoot, "Data2010", "Ichitaro", "1002"))
        File.WriteAllText(Path.Combine(pv_sRoot, "Data2010", "Ichitaro", "1002", "1002001.JTD"), "")

        ClickGo()
        Assert.Equal("データベース再構築が終了しました", CloseRebuildDialog())

        MainProgramStarted()
        ' Compared with the Word run, 1001001 and 1001002 drop to 0,0 and 1002001 becomes 1,0
        ' because of the added .JTD file, while 0901001 stays 1,1.
        Assert.Equal("0901001,1,1 1001001,0,0 1001002,0,0 1002001,1,0", Flags())
    End Sub

    <Fact>
    Public Sub RebuildEndsInErrorOnAShortDaimonNoAndDisablesStart()
        ' '100' is shorter than the seven-digit DaimonNo values, and the rebuild is expected to
        ' end with the error message, result code 3 and 開始 disabled.
        Query(pv_sMaster, "INSERT INTO MainIndex VALUES ('100', 2010, 0, 0)")

        ClickGo()
        Assert.Equal("データベース再構築でエラーが発生しました", CloseRebuildDialog())

        ' Enabled is read through Invoke so that it is read on the launcher's own thread.
        Assert.False(CBool(pv_frmLauncher.Invoke(Function() pv_frmLauncher.btnGo.Enabled)))
        Assert.Equal(3, pb_nResultCode)
        ClickExit()
        MainProgramStarted()
    End Sub

    <Fact>
    Public Sub CancelStopsTheRebuildAndCloseDeletesTheBootRebuildMarker()
        ' Holding the master's write lock keeps the worker at its first row until 中止 is clicked.
        Using conLock As New SqliteConnection("Pooling=False;Data Source=" & pv_sMaster)
            conLock.Open()
            Using cmdLock As SqliteCommand = conLock.CreateCommand()
                cmdLock.CommandText = "BEGIN IMMEDIATE"
                cmdLock.ExecuteNonQuery()
            End Using
            ClickGo()
            Dim frmStop As frmRebuildMain = RebuildDialog("中止")
            ' Leaving the Using after this click disposes the locking connection, which rolls back
            ' its open transaction and releases the lock so the worker can go on and see the
            ' cancel.
            frmStop.Invoke(New MethodInvoker(AddressOf frmStop.btnStop.PerformClick))
        End Using

        Assert.Equal("データベース再構築がキャンセルされました", CloseRebuildDialog())

        ' The cancel test expects the marker file in Database\Update to be gone and YearSelect to
        ' be unchanged.
        Assert.False(File.Exists(Path.Combine(pv_sRoot, "Database", "Update", "___$$$BootRebuild$$$___.$$$")))
        Assert.Equal(2, pb_nResultCode)
        Assert.Equal("2009,1 2010,1", YearSelect())
        ClickExit()
        MainProgramStarted()
    End Sub

    <Fact>
    Public Sub CloseStartsTheMainProgramWithNoupdate()
        StartLauncher()
        ClickExit()

        ' Closing without a rebuild is expected to start the same command line as after a finished
        ' rebuild.
        Assert.Equal("Xam10B_S.exe noupdate", MainProgramStarted())
    End Sub
End Class
