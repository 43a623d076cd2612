Option Explicit On
Option Strict On
Namespace Geometry
''' <summary>
''' Constants for 2 dimensional Geometry
''' </summary>
Public Class GeometryConstants
    ''' <summary>
    ''' Possible relations from a point to a line.
    ''' Members start at 1, so 0 (the default of an unset field) names no position.
    ''' </summary>
    Public Enum PointPositionLine As Byte
        ''' <summary>
        ''' Point is left of line
        ''' </summary>
        LineLeft = 1
        ''' <summary>
        ''' Point is right of line
        ''' </summary>
        LineRight = 2
        ''' <summary>
        ''' Point is on line
        ''' </summary>
        LineOn = 3
    End Enum
    ''' <summary>
    ''' Possible relations from a point to a circle.
    ''' Members start at 1, so 0 (the default of an unset field) names no position.
    ''' </summary>
    Public Enum PointPositionCircle As Byte
        ''' <summary>
        ''' Point is inside circle
        ''' </summary>
        CircleInside = 1
        ''' <summary>
        ''' Point is outside circle
        ''' </summary>
        CircleOutside = 2
        ''' <summary>
        ''' Point is on circle
        ''' </summary>
        CircleOn = 3
    End Enum

    ''' <summary>
    ''' 1e-7. Point3D equality uses it, and it is the start and reset value of
    ''' Point3D.CompTolerance.
    ''' </summary>
    Public Const DEF_TOL As Double = 0.0000001
End Class
End Namespace
