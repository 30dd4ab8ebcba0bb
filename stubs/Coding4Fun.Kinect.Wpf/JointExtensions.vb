' Replacement for the one member of the Coding4Fun Kinect toolkit that is called: Joint.ScaleTo.
Imports System.Runtime.CompilerServices
Imports Microsoft.Kinect

Namespace Global.Coding4Fun.Kinect.Wpf

    Public Module JointExtensions

        ' X from -maxSkeletonX..+maxSkeletonX onto 0..width, Y from +maxSkeletonY..-maxSkeletonY
        ' onto 0..height, stopping at the edges.
        <Extension()>
        Public Function ScaleTo(joint As Joint, width As Integer, height As Integer, maxSkeletonX As Single, maxSkeletonY As Single) As Joint
            joint.Position = New SkeletonPoint With {
                .X = Scale(joint.Position.X, maxSkeletonX, width),
                .Y = Scale(-joint.Position.Y, maxSkeletonY, height),
                .Z = joint.Position.Z
            }
            Return joint
        End Function

        Private Function Scale(position As Single, maxSkeleton As Single, size As Integer) As Single
            Return Math.Max(0, Math.Min(size, (position + maxSkeleton) / (2 * maxSkeleton) * size))
        End Function
    End Module
End Namespace
