' Replacement for the Speech Platform's audio formats: it hands on to System.Speech.AudioFormat.
Namespace Global.Microsoft.Speech.AudioFormat

    Public Class SpeechAudioFormatInfo
        Friend ReadOnly Inner As System.Speech.AudioFormat.SpeechAudioFormatInfo

        Public Sub New(encodingFormat As EncodingFormat, samplesPerSecond As Integer, bitsPerSample As Integer,
                       channelCount As Integer, averageBytesPerSecond As Integer, blockAlign As Integer,
                       formatSpecificData As Byte())
            Inner = New System.Speech.AudioFormat.SpeechAudioFormatInfo(
                encodingFormat, samplesPerSecond, bitsPerSample, channelCount, averageBytesPerSecond, blockAlign, formatSpecificData)
        End Sub
    End Class

    ''' <summary>
    ''' Only Pcm is defined here, while the Speech Platform's enum also has ULaw and ALaw.
    ''' </summary>
    Public Enum EncodingFormat
        Pcm = System.Speech.AudioFormat.EncodingFormat.Pcm
    End Enum
End Namespace
