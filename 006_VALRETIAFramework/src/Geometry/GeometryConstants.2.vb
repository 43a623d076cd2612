Namespace Geometry
    Public Class GeometryConstants

        ''' <summary>
        ''' Members start at 1, so 0 (the default of an unset field) names no position.
        ''' </summary>
        Public Enum PointPositionCircle As Byte
            ''' <summary>
            ''' Point is inside the curve (circle)
            ''' </summary>
            CircleInside = 1

            ''' <summary>
            ''' Point is outside the curve (circle)
            ''' </summary>
            CircleOutside = 2

            ''' <summary>
            ''' Point is on the curve (circle)
            ''' </summary>
            CircleOn = 3
        End Enum

        Public Enum PointPositionLine As Byte
            ''' <summary>
            '''  EndPoint at the left side of the line
            ''' </summary>
            LineLeft = 1

            ''' <summary>
            ''' EndPoint is on the right side of the line
            ''' </summary>
            LineRight = 2

            ''' <summary>
            ''' Point is on the line
            ''' </summary>
            LineOn = 3
        End Enum

        ''' <summary>
        ''' 1e-7. Point3D equality uses it, and it is the start and reset value of
        ''' Point3D.CompTolerance.
        ''' </summary>
        Public Const DEF_TOL As Double = 0.0000001

    End Class
End Namespace
