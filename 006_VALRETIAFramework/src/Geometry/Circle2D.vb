Option Explicit On
Option Strict On
Namespace Geometry
''' <summary>
''' Representation of Circles within 2 dimensional System
''' </summary>
Public Class Circle2D
    ''' <summary>
    ''' Center of Circle
    ''' </summary>
    Private C As Point2D
    ''' <summary>
    ''' Radius of Circle
    ''' </summary>
    Private r As Double
    ''' <summary>
    ''' This tolerance is separate from Point2D's, which Center equality uses.
    ''' </summary>
    Private Shared _CompTolerance As Double = GeometryConstants.DEF_TOL

    ''' <summary>
    ''' Constructor without parameter creates Circle around origin with radius 1
    ''' </summary>
    Public Sub New()
        C = New Point2D(0.0, 0.0)
        r = 1.0#
    End Sub

    ''' <summary>
    ''' Creates a copy of an circle
    ''' </summary>
    ''' <param name="cCircle">Circle to copy from</param>
    Public Sub New(ByVal cCircle As Circle2D)
        C = New Point2D(cCircle.C)
        r = cCircle.r
    End Sub

    ''' <summary>
    ''' Create circle from centerpoint and radius
    ''' </summary>
    ''' <param name="P">Center</param>
    ''' <param name="Rad">Radius</param>
    Public Sub New(ByVal P As Point2D, ByVal Rad As Double)
        C = New Point2D(P)
        ' The sign of Rad is kept here. Only the Radius setter takes the absolute value, so New(p,
        ' -2) has Radius -2.
        r = Rad
    End Sub

    ''' <summary>
    ''' Create circle from center x,y and radius
    ''' </summary>
    ''' <param name="x">Center X</param>
    ''' <param name="y">Center Y</param>
    ''' <param name="Rad">Radius</param>
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal Rad As Double)
        C = New Point2D(x, y)
        r = Rad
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

    ''' <summary>
    ''' Gets or sets the circle center
    ''' </summary>
    ''' <value>circle center point</value>
    Public Property Center() As Point2D
        Get
            ' Returns a copy, so changing the result does not move the circle.
            Return New Point2D(C)
        End Get
        Set(ByVal Value As Point2D)
            ' Copies the coordinates into this circle's own point rather than keeping a reference
            ' to Value.
            C.x = Value.x
            C.y = Value.y
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the circle radius (without sign)
    ''' </summary>
    ''' <value>radius</value>
    Public Property Radius() As Double
        Get
            Return r
        End Get
        Set(ByVal Value As Double)
            r = System.Math.Abs(Value)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Copy values from a circle to actual circle
    ''' </summary>
    ''' <param name="cCircle">Circle to copy from</param>
    Public Sub copy(ByVal cCircle As Circle2D)
        C = New Point2D(cCircle.C)
        r = cCircle.r
    End Sub

    Public Overrides Function ToString() As String
        Return "{C:" + C.ToString() + "R:" + r.ToString + "}"
    End Function
    Public Function ToStringFormat(ByVal Format As String) As String
        Return "{C:" + C.ToStringFormat(Format) + "R:" + r.ToString(Format) + "}"
    End Function

    ''' <summary>
    ''' Calculate the closest point on circle and the position of a testpoint
    ''' </summary>
    ''' <param name="Px">Point to checkt</param>
    ''' <returns>Position of point relative circle</returns>
    Public Function PointIsInside(ByRef Px As Point2D) As GeometryConstants.PointPositionCircle
        ' Positive outside, negative inside. Example: center (0,0), radius 5, point (3,4) gives d
        ' = 0, which is CircleOn.
        Dim d As Double = (Px - C).Length - Radius
        If System.Math.Abs(d) < _CompTolerance Then Return GeometryConstants.PointPositionCircle.CircleOn
        If d < 0 Then Return GeometryConstants.PointPositionCircle.CircleInside
        Return GeometryConstants.PointPositionCircle.CircleOutside
    End Function

    Public Overloads Shared Operator =(ByVal a As Circle2D, ByVal b As Circle2D) As Boolean
        ' The centers are compared with Point2D.CompTolerance and the radii with this class's
        ' tolerance.
        Return (a.Center = b.Center And System.Math.Abs(a.Radius - b.Radius) <= _CompTolerance)
    End Operator
    Public Overloads Shared Operator <>(ByVal a As Circle2D, ByVal b As Circle2D) As Boolean
        ' This is the negation of = by De Morgan. Both operators must be changed together.
        Return (a.Center <> b.Center Or System.Math.Abs(a.Radius - b.Radius) > _CompTolerance)
    End Operator
End Class
End Namespace
