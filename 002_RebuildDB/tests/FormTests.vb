Option Strict On
Option Explicit On

Imports System.IO
Imports Xunit

Public Class FormTests
    <Fact>
    Public Sub ProgressStepsIncrementsAndCompletes()
        RunOnFormsThread(Sub()
                             ' The form is made on the shared STA thread from FormsThread. Wait
                             ' then rethrows a failed assertion from that thread as an
                             ' AggregateException, which fails the test.
                             Using frm As New frmProgress
                                 frm.SetMaximum = 10
                                 frm.PerformStep()
                                 Assert.Equal(1, frm.ProgressBar1.Value)
                                 ' Increment is assigned like a property here. Setting it to 3 is
                                 ' expected to move the bar from 1 to 4, and Complete is expected
                                 ' to fill it to the maximum of 10.
                                 frm.Increment = 3
                                 Assert.Equal(4, frm.ProgressBar1.Value)
                                 frm.Complete()
                                 Assert.Equal(10, frm.ProgressBar1.Value)
                             End Using
                         End Sub).Wait()
    End Sub

    <Fact>
    Public Sub PlaySoundFilePlaysAWavFile()
        Dim sWav As String = Path.GetTempFileName()
        Using wtrWav As New BinaryWriter(File.Create(sWav))
            ' RIFF/WAVE header of 8000 Hz, 8-bit mono PCM, then 800 samples of silence
            wtrWav.Write(Text.Encoding.ASCII.GetBytes("RIFF"))
            ' The RIFF size is 36 more header bytes plus 800 data bytes.
            wtrWav.Write(36 + 800)
            wtrWav.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt "))
            wtrWav.Write(16)
            wtrWav.Write(CShort(1))
            wtrWav.Write(CShort(1))
            wtrWav.Write(8000)
            ' The byte rate 8000 is 8000 Hz × 1 channel × 1 byte, and the block align after it is
            ' 1.
            wtrWav.Write(8000)
            wtrWav.Write(CShort(1))
            wtrWav.Write(CShort(8))
            wtrWav.Write(Text.Encoding.ASCII.GetBytes("data"))
            wtrWav.Write(800)
            ' For unsigned 8-bit PCM, 128 is the midpoint, so these samples are silent.
            wtrWav.Write(Enumerable.Repeat(CByte(128), 800).ToArray())
        End Using

        Dim clsPlayer As New clsSound
        ' There is no assertion, so the test passes if PlaySoundFile returns without throwing.
        clsPlayer.PlaySoundFile(sWav)
        File.Delete(sWav)
    End Sub
End Class
