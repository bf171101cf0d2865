' Plays the sound file at the given path asynchronously through System.Media.SoundPlayer.
Option Strict On
Option Explicit On

Imports System.Media

Public Class clsSound
    Public Sub PlaySoundFile(ByVal sPathName As String)
        Dim sndPlayer As New SoundPlayer(sPathName)
        sndPlayer.Play()
    End Sub
End Class
