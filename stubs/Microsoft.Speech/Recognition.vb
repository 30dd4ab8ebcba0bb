' Replacement for the Microsoft Speech Platform's recognizer: it hands on to the .NET Framework's
' own System.Speech.Recognition, which listens to the audio stream it is given.
Namespace Global.Microsoft.Speech.Recognition

    Public Class Choices
        Friend ReadOnly Inner As New System.Speech.Recognition.Choices()

        Public Sub Add(ParamArray phrases As String())
            Inner.Add(phrases)
        End Sub
    End Class

    Public Class GrammarBuilder
        Friend ReadOnly Inner As New System.Speech.Recognition.GrammarBuilder()

        Public Sub Append(alternateChoices As Choices)
            Inner.Append(alternateChoices.Inner)
        End Sub
    End Class

    Public Class Grammar
        Friend ReadOnly Inner As System.Speech.Recognition.Grammar

        Public Sub New(builder As GrammarBuilder)
            Inner = New System.Speech.Recognition.Grammar(builder.Inner)
        End Sub
    End Class

    ''' <summary>
    ''' Unlike the Speech Platform's engine, this class does not implement IDisposable, so no call
    ''' through it disposes the inner System.Speech engine.
    ''' </summary>
    Public Class SpeechRecognitionEngine
        Private ReadOnly inner As New System.Speech.Recognition.SpeechRecognitionEngine()

        Public Event SpeechRecognized As EventHandler(Of SpeechRecognizedEventArgs)

        Public Sub New()
            AddHandler inner.SpeechRecognized,
                Sub(sender, e) RaiseEvent SpeechRecognized(Me, New SpeechRecognizedEventArgs With {
                    .Result = New RecognitionResult With {.Text = e.Result.Text, .Confidence = e.Result.Confidence}
                })
        End Sub

        Public Sub LoadGrammar(grammar As Grammar)
            inner.LoadGrammar(grammar.Inner)
        End Sub

        Public Sub SetInputToAudioStream(audioSource As IO.Stream, audioFormat As AudioFormat.SpeechAudioFormatInfo)
            inner.SetInputToAudioStream(audioSource, audioFormat.Inner)
        End Sub

        Public Sub RecognizeAsync(mode As RecognizeMode)
            inner.RecognizeAsync(mode)
        End Sub

        Public Sub RecognizeAsyncStop()
            inner.RecognizeAsyncStop()
        End Sub
    End Class

    Public Class SpeechRecognizedEventArgs
        Inherits EventArgs

        Public Property Result As RecognitionResult
    End Class

    ' The recognized Text and its Confidence, as System.Speech found them.
    Public Class RecognitionResult
        Public Property Text As String
        Public Property Confidence As Single
    End Class

    Public Enum RecognizeMode
        [Single] = System.Speech.Recognition.RecognizeMode.Single
        Multiple = System.Speech.Recognition.RecognizeMode.Multiple
    End Enum
End Namespace
