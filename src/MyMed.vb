''' <summary>
''' Plays a WAV file through SoundPlayer and returns without waiting for it to end.
''' </summary>
Module MyMed

    'WAVファイルを再生します(終わるのを待ちません)
    Public Sub SoundPlay(ByVal Path As String)
        Call New Media.SoundPlayer(Path).Play()
    End Sub

End Module
