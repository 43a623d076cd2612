' Axis-aligned bounding rectangle that starts undefined, grows to cover each point or area added,
' and answers containment, overlap and tolerance-based equality queries. A private flag marks
' whether bounds are set, and the XMin to YMax properties report 0 while it is clear. The add
' methods all funnel into _AddPoint, which seeds every bound from the first point and afterwards
' only widens them. Comparisons use a tolerance shared by all Area2D instances.
Option Explicit On
Option Strict On
Namespace Geometry
Public Class Area2D
    ''' <summary>
    ''' A defined area may still have zero width or height; IsValidArea tells these apart.
    ''' </summary>
    Private _areadefined As Boolean
    Private _XMin As Double, _XMax As Double
    Private _YMin As Double, _YMax As Double
    Private Shared _CompTolerance As Double = GeometryConstants.DEF_TOL

    Public Sub New()
        _areadefined = False
    End Sub

    ' Define Area with coordinates of a Area2D()
    Public Sub New(ByVal Area As Area2D)
        _areadefined = False
        _XMin = Area.XMin
        _XMax = Area.XMax
        _YMin = Area.YMin
        _YMax = Area.YMax
        ' The source is read through its properties, so an undefined source gives an undefined
        ' copy with zero bounds.
        _areadefined = Area._areadefined

    End Sub

    Public Sub New(ByVal p1 As Point2D, ByVal P2 As Point2D)
        _areadefined = False
        _XMin = System.Math.Min(p1.x, P2.x)
        _XMax = System.Math.Max(p1.x, P2.x)
        _YMin = System.Math.Min(p1.y, P2.y)
        _YMax = System.Math.Max(p1.y, P2.y)
        ' Distinct points on one vertical line still define the area: (0,0) and (0,5) give width
        ' 0, so IsValidArea is False.
        _areadefined = (p1 <> P2)
    End Sub

    Public Sub New(ByVal xmin As Double, ByVal ymin As Double, _
    ByVal xmax As Double, ByVal ymax As Double)
        _areadefined = False
        _XMin = xmin
        _XMax = xmax
        _YMin = ymin
        _YMax = ymax
        ' Bounds are not sorted: xmin=5, xmax=1 leaves the area undefined, though Width still
        ' reads the stored -4.
        _areadefined = ((_XMin < _XMax) And (_YMin < _YMax))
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
            ' Zero restores the default and a negative value is stored as its magnitude.
            If Value = 0 Then
                _CompTolerance = GeometryConstants.DEF_TOL
            Else
                _CompTolerance = System.Math.Abs(Value)
            End If
        End Set
    End Property
    Public ReadOnly Property IsValidArea() As Boolean
        Get
            Return (_areadefined And Not (_XMax = _XMin) And Not (_YMax = _YMin))
        End Get
    End Property
    Public ReadOnly Property XMin() As Double
        Get
            If _areadefined Then Return _XMin
            Return 0.0
        End Get
    End Property
    Public ReadOnly Property XMax() As Double
        Get
            If _areadefined Then Return _XMax
            Return 0.0
        End Get
    End Property
    Public ReadOnly Property YMin() As Double
        Get
            If _areadefined Then Return _YMin
            Return 0.0
        End Get
    End Property
    Public ReadOnly Property YMax() As Double
        Get
            If _areadefined Then Return _YMax
            Return 0.0
        End Get
    End Property
    Public ReadOnly Property Width() As Double
        Get
            ' Width, Height and Area read the raw fields without checking the defined flag.
            Return (_XMax - _XMin)
        End Get
    End Property
    Public ReadOnly Property Height() As Double
        Get
            Return (_YMax - _YMin)
        End Get
    End Property
    Public ReadOnly Property Area() As Double
        Get
            Return (_XMax - _XMin) * (_YMax - _YMin)
        End Get
    End Property

#End Region

    Public Overrides Function ToString() As String
        Return "{Min: {" + XMin.ToString + ";" + YMin.ToString + "} Max: {" + XMax.ToString + ";" + YMax.ToString + "}}"
    End Function
    Public Function ToStringFormat(ByVal Format As String) As String
        Return "{Min: {" + XMin.ToString(Format) + ";" + YMin.ToString(Format) + "} Max: {" + XMax.ToString(Format) + ";" + YMax.ToString(Format) + "}}"
    End Function
    Public Overloads Shared Operator =(ByVal a As Area2D, ByVal b As Area2D) As Boolean
        ' Both areas must be valid, so two undefined or zero-width areas are unequal and <>
        ' returns True.
        If a.IsValidArea And b.IsValidArea Then
            Return Math.MathExt.EqualWithTolerance(a.XMin, b.XMin, _CompTolerance) And _
            Math.MathExt.EqualWithTolerance(a.YMin, b.YMin, _CompTolerance) And _
            Math.MathExt.EqualWithTolerance(a.XMax, b.XMax, _CompTolerance) And _
            Math.MathExt.EqualWithTolerance(a.YMax, b.YMax, _CompTolerance)
        End If
        Return False
    End Operator
    Public Overloads Shared Operator <>(ByVal a As Area2D, ByVal b As Area2D) As Boolean
        Return Not (a = b)
    End Operator
    Public Overloads Shared Operator +(ByVal a As Area2D, ByVal b As Area2D) As Area2D
        ' The copy keeps a unchanged. If a is undefined, so is the copy, and the sum is b.
        Dim aRes As New Area2D(a)
        aRes.AddArea(b)
        Return aRes
    End Operator

    Public Sub AddPoint(ByVal x As Double, ByVal y As Double)
        _AddPoint(x, y)
    End Sub

    Public Sub AddPoint(ByVal p As Point2D)
        _AddPoint(p.x, p.y)
    End Sub

    ''' <summary>
    ''' An undefined area passed in adds nothing.
    ''' </summary>
    Public Sub AddArea(ByVal a As Area2D)
        If Not a._areadefined Then Exit Sub
        _AddPoint(a.XMin, a.YMin)
        _AddPoint(a.XMax, a.YMax)
    End Sub

    Public Sub Move(ByVal dx As Double, ByVal dy As Double)
        ' Shifts the raw fields even when the area is undefined; a later add overwrites them,
        ' since _AddPoint reseeds an undefined area.
        _XMin += dx
        _XMax += dx
        _YMin += dy
        _YMax += dy
    End Sub

    Public Function IsPointInside(ByVal x As Double, ByVal y As Double) As Boolean
        Return _IsPointInside(x, y)
    End Function

    Public Function IsPointInside(ByVal p As Point2D) As Boolean
        Return _IsPointInside(p.x, p.y)
    End Function

    Public Function IsAreaInside(ByVal a As Area2D) As Boolean
        ' Containment means both corners lie within the bounds on each axis; an undefined a
        ' reports corners (0,0).
        Return _IsPointInside(a.XMin, a.YMin) And _IsPointInside(a.XMax, a.YMax)
    End Function

    Public Function IsAreaOutside(ByVal a As Area2D) As Boolean
        ' If either area is invalid it counts as outside, so AreaIntersects is False for that
        ' pair.
        If Not (IsValidArea And a.IsValidArea) Then Return True
        If a.XMax < XMin _
        Or a.XMin > XMax _
        Or a.YMax < YMin _
        Or a.YMin > YMax Then
            Return True
        End If
        ' Edges touching within tolerance count as outside: [0,1]x[0,1] and [1,2]x[0,1] share x =
        ' 1, so AreaIntersects is False for them.
        If Math.MathExt.EqualWithTolerance(a.XMax, XMin, _CompTolerance) _
                Or Math.MathExt.EqualWithTolerance(a.XMin, XMax, _CompTolerance) _
                Or Math.MathExt.EqualWithTolerance(a.YMax, YMin, _CompTolerance) _
                Or Math.MathExt.EqualWithTolerance(a.YMin, YMax, _CompTolerance) _
                Then Return True
        Return False
    End Function

    Public Function AreaIntersects(ByVal a As Area2D) As Boolean
        Return Not (IsAreaOutside(a))
    End Function


#Region "Private Methods"
    Private Sub _AddPoint(ByVal x As Double, ByVal y As Double)
        If Not _areadefined Then
            _XMin = x
            _XMax = x
        Else
            If x < _XMin Then
                _XMin = x
            ElseIf x > _XMax Then
                _XMax = x
            End If
        End If

        If Not _areadefined Then
            _YMin = y
            _YMax = y
        Else
            If y < _YMin Then
                _YMin = y
            ElseIf y > _YMax Then
                _YMax = y
            End If
        End If
        ' Set only after both axes, because the y branch must still see the old flag to seed y.
        _areadefined = True
    End Sub

    Private Function _IsPointInside(ByVal x As Double, ByVal y As Double) As Boolean
        If Not (Math.MathExt.IsInIntervall(x, _XMin, _XMax, _CompTolerance)) Then Return False
        If Not (Math.MathExt.IsInIntervall(y, _YMin, _YMax, _CompTolerance)) Then Return False
        Return True
    End Function
#End Region
End Class
End Namespace
