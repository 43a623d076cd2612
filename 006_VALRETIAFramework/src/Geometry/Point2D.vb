' Mutable 2D point that also serves as a vector, supplying length, normalization, scaling,
' interpolation, the angle from this point to another, side-of-line and circle-position tests, and
' arithmetic operators. Equality and the near-zero snapping in LineAngle use a tolerance shared by
' every Point2D but separate from the other geometry classes. The side test chains LineAngle into
' RotatePoint. Each operator returns a new point and leaves its operands unchanged.
Option Explicit On
Option Strict On
Imports log4net

Namespace Geometry
''' <summary>
''' Representation of a Point in two dimensional Space with x and y coordinates
''' </summary>
Public Class Point2D
    Public Property x As Double
    Public Property y As Double
    Private Shared _CompTolerance As Double = GeometryConstants.DEF_TOL

    ''' <summary>
    ''' Constructor with default values (0.0,0.0)
    ''' </summary>
    Public Sub New()
        x = 0.0
        y = 0.0
    End Sub

    ''' <summary>
    ''' Constructor with given values
    ''' </summary>
    ''' <param name="dx">x Coordinate</param>
    ''' <param name="dy">y Coordinate</param>
    Public Sub New(ByVal dx As Double, ByVal dy As Double)
        x = dx
        y = dy
    End Sub


    ''' <summary>
    ''' Constructor as copy
    ''' </summary>
    ''' <param name="pPoint">vector to copy from</param>
    Public Sub New(ByVal pPoint As Point2D)
        ' Tested with Is because the overloaded = reads x and y of both sides; a Nothing source
        ' yields the origin.
        If pPoint Is Nothing Then
            x = 0.0
            y = 0.0
        Else
            x = pPoint.x
            y = pPoint.y
        End If
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Tolercance value for comparison
    ''' </summary>
    Public Shared Property CompTolerance() As Double
        Get
            Return _CompTolerance
        End Get
        Set(ByVal Value As Double)
            If Value = 0 Then
                _CompTolerance = GeometryConstants.DEF_TOL
            Else
                _CompTolerance = System.Math.Abs(Value)
            End If
        End Set
    End Property
#End Region

    Public Overrides Function ToString() As String
        Return "{" + x.ToString + ":" + y.ToString + "}"
    End Function
    Public Function ToStringFormat(ByVal Format As String) As String
        Return "{" + x.ToString(Format) + ":" + y.ToString(Format) + "}"
    End Function
    ''' <summary>
    ''' Length of vector squared
    ''' </summary>
    ''' <returns>Length squared</returns>
    Public Function SquaredLength() As Double
        Return (x * x) + (y * y)
    End Function

    ''' <summary>
    ''' Length of vector
    ''' </summary>
    ''' <returns>Length</returns>
    Public Function Length() As Double
        Return System.Math.Sqrt((x * x) + (y * y))
    End Function


    ''' <summary>
    ''' Normalvector to actual vector
    ''' </summary>
    ''' <returns>Normalvector</returns>
    Public Function Perpendicular() As Point2D
        ' Quarter turn counterclockwise: (1,0) becomes (0,1). Line2D uses this to turn a direction
        ' into a normal.
        Return New Point2D(-y, x)
    End Function

    ''' <summary>
    ''' Create normalized vector (len 1.0)
    ''' </summary>
    ''' <returns>normalized vector</returns>
    Public Function Normalize() As Point2D
        Dim dTemp As Double = Length()
        ' A zero vector comes back as a zero copy, just as NormalizeMe leaves a zero vector as it
        ' is.
        If (dTemp = 0) Then Return New Point2D(Me)
        Return New Point2D(x / dTemp, y / dTemp)
    End Function

    Public Sub NormalizeMe()
        Dim dTemp As Double = Length()
        If (dTemp = 0) Then Exit Sub
        x = x / dTemp
        y = y / dTemp
    End Sub

    ''' <summary>
    ''' Scale vector to a length
    ''' </summary>
    ''' <param name="Newlen">New length of vector</param>
    ''' <returns>Scaled vector</returns>
    Public Function Scale(ByRef Newlen As Double) As Point2D
        ' This sets a length rather than multiplying: (3,4).Scale(10) is (6,8), a negative length
        ' points the result the other way, and a zero vector stays zero.
        Dim curlen As Double = Length()
        If Not curlen = 0 Then
            Return New Point2D(Newlen * x / curlen, Newlen * y / curlen)
        End If
        Return New Point2D(Me)
    End Function

    ''' <summary>
    ''' Linear interpolation between this vector and a second vector
    ''' </summary>
    ''' <param name="Hi">second vector</param>
    ''' <param name="alpha">interpolation factor (0: this vector, 1: second vector)</param>
    ''' <returns>interpolated vector</returns>
    Public Function LinearInterpolatedVector(ByVal Hi As Point2D, ByVal alpha As Double) As Point2D
        ' alpha outside 0..1 extrapolates beyond either end.
        LinearInterpolatedVector = New Point2D(x + (Hi.x - x) * alpha, y + (Hi.y - y) * alpha)
    End Function

    ''' <summary>
    ''' Distance between to point defined as vector and a vector
    ''' </summary>
    ''' <param name="b">point</param>
    ''' <returns>distance between both points</returns>
    Public Function DistanceBetweenPoints(ByRef b As Point2D) As Double
        Dim bx As Double = x - b.x
        Dim by As Double = y - b.y
        Return System.Math.Sqrt(bx * bx + by * by)
    End Function

    Public Function RotatePoint(ByRef alpha As Double) As Point2D
        Dim sin_a As Double = System.Math.Sin(alpha)
        Dim cos_a As Double = System.Math.Cos(alpha)
        ' Returns (cos a·x + sin a·y, sin a·x - cos a·y); PointPositonToVectorAngle uses only its
        ' y component.
        Dim ax As Double = cos_a * x + sin_a * y
        Dim ay As Double = sin_a * x - cos_a * y

        Return New Point2D(ax, ay)
    End Function

    Public Function LineAngle(ByRef p2 As Point2D) As Double
        Dim bx As Double = p2.x - x
        Dim by As Double = p2.y - y
        Dim alpha As Double
        ' Components within tolerance snap to 0, so near-axis directions take the exact branches
        ' below and coincident points return 0.
        If System.Math.Abs(bx) < _CompTolerance Then bx = 0.0#
        If System.Math.Abs(by) < _CompTolerance Then by = 0.0#

        If bx = 0 And by = 0 Then Return 0.0#
        If bx = 0 Then
            alpha = System.Math.PI / 2.0#
            If by < 0 Then alpha += System.Math.PI

        ElseIf by = 0 Then
            alpha = 0.0#
            If bx < 0 Then alpha = System.Math.PI
        Else
            ' Atan yields (-π/2, π/2), and the two shifts map every quadrant into [0, 2π); e.g.
            ' bx=1, by=-1 gives -π/4, then 3π/4, then 7π/4.
            alpha = System.Math.Atan(by / bx)
            If alpha < 0 Then alpha += System.Math.PI
            If by < 0 Then alpha += System.Math.PI
        End If
        Return alpha
    End Function

    Public Function PointPositonToVectorAngle(ByRef pTest As Point2D, ByRef alpha As Double) As GeometryConstants.PointPositionLine
        Dim pc As Point2D = pTest - Me
        Dim d As Double

        pc = pc.RotatePoint(alpha)
        ' d = sin α·pc.x - cos α·pc.y is the negated cross product of the direction (cos α, sin α)
        ' with pc, so d < 0 means pTest is counterclockwise of the direction. Example: from (0,0)
        ' at α=0, pTest (1,1) gives d=-1, which is LineLeft.
        d = pc.y
        ' Calc Point is on Line
        If Math.MathExt.EqualWithTolerance(d, 0.0, _CompTolerance) Then
            Return GeometryConstants.PointPositionLine.LineOn
        End If
        'Test Side
        If d < 0 Then
            Return GeometryConstants.PointPositionLine.LineLeft
        End If
        Return GeometryConstants.PointPositionLine.LineRight
    End Function

    Public Function ParameterOfPointOnLineFromPointToPoint(ByRef Q As Point2D, ByRef R As Point2D) As Double
        Dim useX As Boolean
        Dim t As Point2D
        Dim dl As Double
        Dim a1 As Double, aq As Double, ar As Double

        t = R - Q
        ' Only the axis along which Q to R spans more is examined, and Me's other coordinate is
        ' not checked.
        useX = (System.Math.Abs(t.x) >= System.Math.Abs(t.y))
        If useX Then
            a1 = Me.x
            aq = Q.x
            ar = R.x
            dl = t.x
        Else
            a1 = Me.y
            aq = Q.y
            ar = R.y
            dl = t.y
        End If
        ' Returns 0..1 when Me's coordinate lies between Q and R, -1 beyond Q and -2 beyond R;
        ' e.g. Q=(0,0), R=(4,1), Me.x=1 gives 0.25, and Me.x=-1 gives -1.
        If dl > 0 Then
            If (a1 - aq >= 0) And (ar - a1 >= 0) Then
                Return (a1 - aq) / dl
            ElseIf a1 - aq < 0 Then
                Return -1
            Else
                Return -2
            End If
        Else
            ' With dl < 0 the bounds swap roles: Q=(4,0), R=(0,0), Me.x=1 gives (1-4)/(-4) = 0.75.
            If (a1 - ar >= 0) And (aq - a1 >= 0) Then
                Return (a1 - aq) / dl
            ElseIf ar - a1 < 0 Then
                Return -1
            Else
                Return -2
            End If
        End If
    End Function


    Public Function PointPositonToVectorPoint(ByRef pTest As Point2D, ByRef b As Point2D) As GeometryConstants.PointPositionLine
        ' The side is judged relative to the direction from this point toward b.
        Dim alpha As Double = Me.LineAngle(b)
        Return PointPositonToVectorAngle(pTest, alpha)
    End Function

    Public Function PointPositionToCircle(ByRef pTest As Point2D, ByVal dRad As Double) As GeometryConstants.PointPositionCircle
        Dim d As Double
        d = (pTest - Me).Length - dRad
        ' Points within tolerance of the rim count as on it; otherwise the sign of distance minus
        ' radius decides.
        If Math.MathExt.EqualWithTolerance(d, 0.0, _CompTolerance) Then
            Return GeometryConstants.PointPositionCircle.CircleOn
        End If
        If d < 0 Then
            Return GeometryConstants.PointPositionCircle.CircleInside
        End If
        Return GeometryConstants.PointPositionCircle.CircleOutside
    End Function
#Region "Operator Overloading"
    Public Overloads Shared Operator -(ByVal pPoint As Point2D) As Point2D
        Return New Point2D(-pPoint.x, -pPoint.y)
    End Operator

    Public Overloads Shared Operator =(ByVal a As Point2D, ByVal b As Point2D) As Boolean
        ' Each axis is compared separately, so matching points lie within a square of half-side
        ' tolerance, not a circle.
        Return (System.Math.Abs(a.x - b.x) <= _CompTolerance And System.Math.Abs(a.y - b.y) <= _CompTolerance)

    End Operator
    Public Overloads Shared Operator <>(ByVal a As Point2D, ByVal b As Point2D) As Boolean
        Return Not (a = b)
    End Operator

    Public Overloads Shared Operator +(ByVal a As Point2D, ByVal b As Point2D) As Point2D
        Return New Point2D(a.x + b.x, a.y + b.y)
    End Operator

    Public Overloads Shared Operator -(ByVal a As Point2D, ByVal b As Point2D) As Point2D
        Return New Point2D(a.x - b.x, a.y - b.y)
    End Operator

    Public Overloads Shared Operator *(ByVal a As Point2D, ByVal Factor As Double) As Point2D
        ' Multiplies by a factor, unlike Scale, which sets a length.
        Return New Point2D(Factor * a.x, Factor * a.y)
    End Operator

    Public Overloads Shared Operator *(ByVal a As Point2D, ByVal b As Point2D) As Double
        ' Dot product; Line2D uses it for N·p.
        Return a.x * b.x + a.y * b.y
    End Operator
#End Region
End Class
End Namespace
