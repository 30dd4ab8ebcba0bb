' Replacement for the two viewer controls of the Kinect samples that MainWindow.xaml uses.
Imports Microsoft.Kinect

Namespace Global.Microsoft.Samples.Kinect.WpfViewers

    ' The sensor a control works with, bindable.
    Public MustInherit Class KinectControl
        Inherits FrameworkElement

        Public Shared ReadOnly KinectProperty As DependencyProperty =
            DependencyProperty.Register("Kinect", GetType(KinectSensor), GetType(KinectControl))

        Public Property Kinect As KinectSensor
            Get
                Return GetValue(KinectProperty)
            End Get
            Set(value As KinectSensor)
                SetValue(KinectProperty, value)
            End Set
        End Property
    End Class

    ' Chooses the first sensor there is, Nothing when there is none.
    Public Class KinectSensorChooser
        Inherits KinectControl

        Public Sub New()
            Kinect = KinectSensor.KinectSensors.FirstOrDefault()
        End Sub
    End Class

    ' The stand-in sensor has no camera: its view is a black area.
    Public Class KinectColorViewer
        Inherits KinectControl

        Protected Overrides Sub OnRender(drawingContext As DrawingContext)
            drawingContext.DrawRectangle(Brushes.Black, Nothing, New Rect(RenderSize))
        End Sub
    End Class
End Namespace
