Namespace Base
    ''' <summary>Plays a .wav file; a bare file name is looked up in the sounds folder.</summary>
    Public Class PTWaveFile
        Public fileName As String
        Private mPlayer As Media.SoundPlayer

        Public Sub Play()
            Play(fileName)
        End Sub

        Public Sub Play(ByVal file As String)
            StopLoop()
            If String.IsNullOrEmpty(file) Then Return
            If Not IO.File.Exists(file) Then file = IO.Path.Combine(Main.config.soundsFolder, file)
            mPlayer = New Media.SoundPlayer(file)
            mPlayer.Play()
        End Sub

        Public Sub StopLoop()
            If mPlayer IsNot Nothing Then mPlayer.Stop()
        End Sub
    End Class
End Namespace
