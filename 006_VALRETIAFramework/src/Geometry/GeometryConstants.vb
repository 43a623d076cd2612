Option Explicit On
Option Strict On
Namespace Geometry
''' <summary>
''' Constants for 2 dimensional Geometry
''' </summary>
Public Class GeometryConstants
    ''' <summary>
    ''' Possible relations from a point to a line
    ''' </summary>
    Public Enum PointPositionLine
        ''' <summary>
        ''' Point is on line
        ''' </summary>
        LineOn
        ''' <summary>
        ''' Point is left of line
        ''' </summary>
        LineLeft
        ''' <summary>
        ''' Point is right of line
        ''' </summary>
        LineRight
    End Enum
    ''' <summary>
    ''' Possible relations from a point to a circle
    ''' </summary>
    Public Enum PointPositionCircle
        ''' <summary>
        ''' Point is on circle
        ''' </summary>
        CircleOn
        ''' <summary>
        ''' Point is inside circle
        ''' </summary>
        CircleInside
        ''' <summary>
        ''' Point is outside circle
        ''' </summary>
        CircleOutside
    End Enum
End Class
End Namespace
