' Stand-in for the Kinect for Windows SDK 1.x and its sensor: one sensor that sees one person,
' fully tracked, standing at the centre 2 m away. It has no camera; the machine's default
' microphone, heard through NAudio, stands in for its microphone array.
Imports System.IO
Imports System.Threading
Imports NAudio.Wave

Namespace Global.Microsoft.Kinect

    Public Class KinectSensor
        Implements IDisposable

        Public Shared ReadOnly Property KinectSensors As New List(Of KinectSensor) From {New KinectSensor()}

        Private frameTimer As Timer

        Public Event AllFramesReady As EventHandler(Of AllFramesReadyEventArgs)

        Public ReadOnly Property AudioSource As New KinectAudioSource()
        Public ReadOnly Property SkeletonStream As New SkeletonStream()
        Public ReadOnly Property ColorStream As New ColorImageStream()
        Public ReadOnly Property DepthStream As New DepthImageStream()

        Public ReadOnly Property IsRunning As Boolean
            Get
                Return frameTimer IsNot Nothing
            End Get
        End Property

        ' Frames come about 30 times a second, on the thread that started the sensor.
        Public Sub Start()
            Dim context = If(SynchronizationContext.Current, New SynchronizationContext())
            frameTimer = New Timer(Sub() context.Post(AddressOf RaiseFrame, Nothing), Nothing, 0, 33)
        End Sub

        Private Sub RaiseFrame(state As Object)
            If IsRunning Then
                RaiseEvent AllFramesReady(Me, New AllFramesReadyEventArgs(SkeletonStream.IsEnabled))
            End If
        End Sub

        Public Sub [Stop]()
            frameTimer?.Dispose()
            frameTimer = Nothing
            AudioSource.Stop()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
        End Sub
    End Class

    ' The machine's default microphone stands in for the microphone array.
    Public Class KinectAudioSource
        Private microphone As MicrophoneStream

        Public Function Start() As Stream
            microphone = New MicrophoneStream()
            Return microphone
        End Function

        Friend Sub [Stop]()
            microphone?.Dispose()
            microphone = Nothing
        End Sub
    End Class

    ' 16 kHz, 16-bit mono PCM, as the array gives it. A read waits for sound, and the stream ends
    ' only when the sensor stops.
    Friend Class MicrophoneStream
        Inherits Stream

        Private ReadOnly waveIn As New WaveInEvent With {.WaveFormat = New WaveFormat(16000, 16, 1)}
        Private ReadOnly heard As New BufferedWaveProvider(waveIn.WaveFormat) With {.ReadFully = False, .DiscardOnBufferOverflow = True}
        Private stopped As Boolean

        Public Sub New()
            AddHandler waveIn.DataAvailable, Sub(sender, e) heard.AddSamples(e.Buffer, 0, e.BytesRecorded)
            waveIn.StartRecording()
        End Sub

        Public Overrides Function Read(buffer As Byte(), offset As Integer, count As Integer) As Integer
            Do While heard.BufferedBytes = 0 AndAlso Not stopped
                Thread.Sleep(10)
            Loop
            Return heard.Read(buffer, offset, count)
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If Not stopped Then
                stopped = True
                waveIn.StopRecording()
                waveIn.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides ReadOnly Property CanRead As Boolean = True
        Public Overrides ReadOnly Property CanSeek As Boolean = False
        Public Overrides ReadOnly Property CanWrite As Boolean = False

        Public Overrides ReadOnly Property Length As Long
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        Public Overrides Property Position As Long
            Get
                Throw New NotSupportedException()
            End Get
            Set(value As Long)
                Throw New NotSupportedException()
            End Set
        End Property

        Public Overrides Sub Flush()
        End Sub

        Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
            Throw New NotSupportedException()
        End Function

        Public Overrides Sub SetLength(value As Long)
            Throw New NotSupportedException()
        End Sub

        Public Overrides Sub Write(buffer As Byte(), offset As Integer, count As Integer)
            Throw New NotSupportedException()
        End Sub
    End Class

    Public Class SkeletonStream
        Public Property IsEnabled As Boolean

        ''' <summary>
        ''' The smoothing parameters are ignored here, whereas the SDK applies them to the joint
        ''' positions it reports.
        ''' </summary>
        Public Sub Enable(parameters As TransformSmoothParameters)
            IsEnabled = True
        End Sub
    End Class

    Public Class ColorImageStream
        ''' <summary>
        ''' The body is empty, so the format is ignored and no colour frames ever arrive, whereas
        ''' the SDK starts delivering colour frames in that format.
        ''' </summary>
        Public Sub Enable(format As ColorImageFormat)
        End Sub
    End Class

    Public Class DepthImageStream
        ''' <summary>
        ''' The body is empty here too, so no depth frames arrive, unlike the SDK.
        ''' </summary>
        Public Sub Enable(format As DepthImageFormat)
        End Sub
    End Class

    Public Class AllFramesReadyEventArgs
        Inherits EventArgs

        Private ReadOnly skeletonsEnabled As Boolean

        Public Sub New(skeletonsEnabled As Boolean)
            Me.skeletonsEnabled = skeletonsEnabled
        End Sub

        ' Nothing until the skeleton stream is enabled.
        Public Function OpenSkeletonFrame() As SkeletonFrame
            Return If(skeletonsEnabled, New SkeletonFrame(), Nothing)
        End Function
    End Class

    Public Class SkeletonFrame
        Implements IDisposable

        ' The first entry is the person at the centre, 2 m away; the others are not tracked.
        Public Sub CopySkeletonDataTo(skeletons As Skeleton())
            For i = 0 To skeletons.Length - 1
                skeletons(i) = New Skeleton()
            Next
            skeletons(0).TrackingState = SkeletonTrackingState.Tracked
            skeletons(0).Joints(JointType.HipCenter) = New Joint With {.Position = New SkeletonPoint With {.Z = 2}}
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Skeleton
        Public Property TrackingState As SkeletonTrackingState
        ''' <summary>
        ''' Only the first skeleton's dictionary gets a HipCenter entry, so reading
        ''' Joints(JointType.HipCenter) on any other skeleton throws KeyNotFoundException, whereas
        ''' the SDK's joint collection holds every joint on every skeleton.
        ''' </summary>
        Public ReadOnly Property Joints As New Dictionary(Of JointType, Joint)
    End Class

    Public Structure Joint
        Public Property Position As SkeletonPoint
    End Structure

    Public Structure SkeletonPoint
        Public Property X As Single
        Public Property Y As Single
        Public Property Z As Single
    End Structure

    Public Structure TransformSmoothParameters
        Public Property Smoothing As Single
        Public Property Correction As Single
        Public Property Prediction As Single
        Public Property JitterRadius As Single
        Public Property MaxDeviationRadius As Single
    End Structure

    Public Enum JointType
        HipCenter
    End Enum

    Public Enum SkeletonTrackingState
        NotTracked
        PositionOnly
        Tracked
    End Enum

    Public Enum ColorImageFormat
        RgbResolution640x480Fps30
    End Enum

    Public Enum DepthImageFormat
        Resolution640x480Fps30
    End Enum
End Namespace
