' Line in the plane held in two synced forms: implicit, a normal N and offset c with N·X + c = 0
' on the line, and explicit, a point U and direction V. The private conversions rebuild one form
' from the other. The Normalized flag records whether N and V have unit length, which
' PointOnLineNearestPoint checks. SetImplicit and SetExplicit convert first and normalize
' afterwards, while the two-point constructor and ThroughTwoPoints normalize V up front and derive
' N from it.
Option Explicit On
Imports log4net
Namespace Geometry
''' <summary>
''' Representation of a 2D Line
''' </summary>
Public Class Line2D
    ''' <summary>
    ''' For a line built from points this is V turned a quarter turn counterclockwise, so it has V's
    ''' length.
    ''' </summary>
    Private N As Point2D
    ''' <summary>
    ''' Kept so that N·U + c = 0; its sign follows N, e.g. the line through (0,2) and (4,2) gets
    ''' N=(0,1) and c=-2.
    ''' </summary>
    Private c As Double
    Private U As Point2D
    Private V As Point2D
    Private Normalized As Boolean
    Private Shared _CompTolerance As Double = GeometryConstants.DEF_TOL

#Region "Constructor"
    Public Sub New()
        N = New Point2D()
        c = 0
        U = New Point2D()
        V = New Point2D()
        Normalized = False
    End Sub
    Public Sub New(ByVal lLine As Line2D)
        N = New Point2D(lLine.N)
        c = lLine.c
        U = New Point2D(lLine.U)
        V = New Point2D(lLine.V)
        Normalized = lLine.Normalized
    End Sub
    Public Sub New(ByVal p1 As Point2D, ByVal p2 As Point2D)
        U = New Point2D(p1)
        ' Coincident points leave V as the zero vector, since Normalize returns a zero vector
        ' unchanged.
        V = (p2 - p1).Normalize
        Normalized = True   ' V =1 , U=If(intern)
        N = New Point2D()
        ExplicitToImplicit()
    End Sub
#End Region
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
    ''' Implicit Normal definition on Line
    ''' </summary>
    ''' <value>Normal</value>
    ''' <remarks>If Line is normalized than Normal has lenght 1, otherwise not</remarks>
    Public ReadOnly Property pN() As Point2D
        Get
            Return New Point2D(N)
        End Get
    End Property

    ''' <summary>
    ''' Length of distance to Line from Origin in direction of Normal
    ''' if Line is Normalized then the length is also the distance from Origin
    ''' </summary>
    ''' <value>c>=0</value>
    Public ReadOnly Property dC() As Double
        Get
            Return c
        End Get
    End Property

    ''' <summary>
    ''' A Point on Line
    ''' </summary>
    ''' <value>Point on line</value>
    Public ReadOnly Property pU() As Point2D
        Get
            Return New Point2D(U)
        End Get
    End Property

    ''' <summary>
    ''' Direction of Line
    ''' </summary>
    ''' <value>Direction</value>
    Public ReadOnly Property pV() As Point2D
        Get
            Return New Point2D(V)
        End Get
    End Property

    ''' <summary>
    ''' Returns True if Line is normalized
    ''' </summary>
    ''' <value>True/False</value>
    Public ReadOnly Property IsNormalized() As Boolean
        Get
            Return Normalized
        End Get
    End Property

#End Region

    Public Sub Copy(ByVal lLine As Line2D)
        N = New Point2D(lLine.N)
        c = lLine.c
        U = New Point2D(lLine.U)
        V = New Point2D(lLine.V)
        Normalized = lLine.Normalized
    End Sub
    Public Overrides Function ToString() As String
        Return "{N:" & N.ToString & ";" & c.ToString & ";U:" & U.ToString & ";V:" & V.ToString & ";" & IIf(Normalized, "Norm", "NotNorm") & "}"
    End Function
    Public Function ToStringFormat(ByVal Format As String) As String
        Return "{N:" & N.ToStringFormat(Format) & ";" & c.ToString(Format) & ";U:" & U.ToStringFormat(Format) & ";V:" & V.ToStringFormat(Format) & ";" & IIf(Normalized, "Norm", "NotNorm") & "}"
    End Function
    Public Sub SetImplicit(ByVal pNormal As Point2D, ByVal dc As Double)
        N = New Point2D(pNormal)
        Me.c = dc
        Normalized = False
        ' Conversion runs while Normalized is False, so PointOnLineNearestPoint divides by |N| and
        ' finds the right U; only then are N, c and V scaled.
        ImplicitToExplicit()
        Normalize()
    End Sub
    Public Sub SetExplicit(ByVal pU As Point2D, ByVal pV As Point2D)
        U = New Point2D(pU)
        V = New Point2D(pV)
        Normalized = False
        ExplicitToImplicit()
        Normalize()
    End Sub
    Public Sub ThroughTwoPoints(ByVal p1 As Point2D, ByVal p2 As Point2D)
        U = New Point2D(p1)
        V = (p2 - p1).Normalize
        Normalized = True   ' V =1 , U=If(intern)
        ExplicitToImplicit()
    End Sub
    Public Sub Normalize()
        ' c is divided by the old length before N is normalized; swapping these lines would divide
        ' by 1.
        c /= N.Length
        N.NormalizeMe()
        V.NormalizeMe()
        Normalized = True
    End Sub

    Public Function DistanceFromPoint(ByRef p As Point2D) As Double
        Dim pD As Point2D = PointOnLineNearestPoint(p)
        Return p.DistanceBetweenPoints(pD)
    End Function
    Public Function PointOnLineNearestPoint(ByRef p As Point2D) As Point2D
        Dim f As Double
        ' f is N·p + c, which after division by |N| is p's signed distance from the line; Scale
        ' makes a vector along N of length f, so subtracting it drops p onto the line. Example:
        ' N=(0,1), c=-2, p=(3,5) gives f=3 and result (3,2).
        f = c + N * p
        If Not Normalized Then f /= N.Length
        Return New Point2D(p - N.Scale(f))
    End Function
    Public Function PointOnLineNearestOrigin() As Point2D
        Dim pPoint As New Point2D(0.0, 0.0)
        Return PointOnLineNearestPoint(pPoint)
    End Function
    Public Function PointIntersectWithLine(ByVal m As Line2D) As Point2D
        Dim dTemp As Double
        dTemp = N * m.V

        ' A zero dot product means m runs parallel to this line, and Nothing is returned.
        If (System.Math.Abs(dTemp) <= _CompTolerance) Then
            Return Nothing
        End If

        ' Solves N·(m.U - t·m.V) + c = 0 for t, matching the subtraction on the next line.
        dTemp = (N * m.U + dC) / dTemp

        Return m.pU - m.pV * dTemp
    End Function
    Public Function PerpendicularLineThroughPoint(ByRef p As Point2D) As Line2D
        Dim pOnLine As Point2D = PointOnLineNearestPoint(p)
        ' If p is on the line, both points coincide, so the normal gives the direction.
        If p = pOnLine Then Return New Line2D(p, p + N)
        Return New Line2D(p, pOnLine)
    End Function

    Public Function PointOfIntersectionLineLine(ByRef l2 As Line2D, ByRef Intersection As Point2D) As Boolean
        Dim denom As Double
        Dim result As Double

        denom = N * l2.V
        If System.Math.Abs(denom) < _CompTolerance Then
            'Lines are parallel
            Return False
        End If

        result = N * l2.U + c
        ' Scale gives a vector along l2.V of length result/denom, reversed by the minus sign; on
        ' the parallel case Intersection is left untouched.
        Intersection = l2.U + l2.V.Scale(-(result / denom))
        Return True
    End Function
#Region "Operator Overloading"
    Public Overloads Shared Operator =(ByVal a As Line2D, ByVal b As Line2D) As Boolean
        ' Operands are normalized in place so N and c compare on one scale; the same line with
        ' opposite direction has negated N and c and compares unequal.
        If Not a.IsNormalized Then a.Normalize()
        If Not b.IsNormalized Then b.Normalize()
        Return (a.N = b.N And Math.MathExt.EqualWithTolerance(a.c, b.c, _CompTolerance))
    End Operator
    Public Overloads Shared Operator <>(ByVal a As Line2D, ByVal b As Line2D) As Boolean
        Return Not (a = b)
    End Operator
#End Region

    Private Sub ImplicitToExplicit()
        U = PointOnLineNearestOrigin()
        ' V = (N.y, -N.x), which ExplicitToImplicit turns back into N, so the two conversions undo
        ' each other.
        V = (-N).Perpendicular
    End Sub
    Private Sub ExplicitToImplicit()
        N = V.Perpendicular()
        ' c = -(N·U) places U on the line N·X + c = 0.
        c = -(N * U)
    End Sub

End Class
End Namespace
