Namespace Geometry
    ''' <summary>
    ''' Describes a 3D point
    ''' </summary>
    Public Class Point3D
        ''' <summary>
        ''' Shared by every Point3D. The = and &lt;&gt; operators compare against DEF_TOL directly
        ''' and do not read this value.
        ''' </summary>
        Private Shared _CompTolerance As Double = GeometryConstants.DEF_TOL

        Public Shared Property CompTolerance As Double
            Get
                Return _CompTolerance
            End Get
            Set(ByVal value As Double)
                ' Zero restores the default instead of disabling the tolerance. A negative value
                ' is stored as its magnitude, so -0.001 becomes 0.001.
                If value = 0 Then
                    _CompTolerance = GeometryConstants.DEF_TOL
                Else
                    _CompTolerance = System.Math.Abs(value)
                End If
            End Set
        End Property


        Public Sub New()
            x = 0
            y = 0
            z = 0
        End Sub


        Public Sub New(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
            x = dx
            y = dy
            z = dz
        End Sub


        ''' <summary>
        ''' Nothing yields the origin (0,0,0) instead of throwing.
        ''' </summary>
        Public Sub New(ByVal pPoint As Point3D)
            If pPoint Is Nothing Then
                x = 0
                y = 0
                z = 0
            Else
                x = pPoint.x
                y = pPoint.y
                z = pPoint.z
            End If
        End Sub


        ''' <summary>
        ''' Copy given point
        ''' </summary>
        Public Sub Copy(ByVal pPoint As Point3D)

            ' Unlike the copy constructor, this has no Nothing check.
            x = pPoint.x
            y = pPoint.y
            z = pPoint.z

        End Sub

        Public Overrides Function ToString() As String
            ' Numbers use the current culture and ":" separates them, e.g. "{1:2:3}". With Format
            ' "0.00" the result is "{1.00:2.00:3.00}".
            Return "{" & x.ToString() & ":" & y.ToString() & ":" & z.ToString() & "}"
        End Function

        Public Function ToStringFormat(ByVal Format As String) As String
            Return "{" & x.ToString(Format) & ":" & y.ToString(Format) & ":" & z.ToString(Format) & "}"
        End Function

        ''' <summary>
        ''' Return the squared length of the Vector3D
        ''' </summary>
        Public Function SquaredLength() As Double

            Return x * x + y * y + z * z

        End Function

        ''' <summary>
        ''' Return the length of the Vector3D
        ''' </summary>
        Public Function Length() As Double

            Return System.Math.Sqrt(Me.SquaredLength)

        End Function

        ''' <summary>
        ''' Return a normalized version of the Vector3D
        ''' </summary>
        Public Function Normalize() As Point3D
            Dim len As Double = Me.Length

            ' A zero-length vector cannot be divided by its length, so a copy of it is returned
            ' unchanged.
            If len <> 0.0 Then
                Return New Point3D(x / len, y / len, z / len)
            End If
            Return New Point3D(Me)
        End Function


        ''' <summary>
        ''' Return the vector3D scaled by newLen
        ''' </summary>
        Public Function Scale(ByRef Newlen As Double) As Point3D
            ' Example: (3,4,0) has length 5, so Newlen 10 gives (6,8,0). A zero-length vector
            ' comes back as an unscaled copy.
            Dim olen As Double = Me.Length

            If olen <> 0.0 Then
                Return New Point3D(Newlen * x / olen, Newlen * y / olen, Newlen * z / olen)
            End If
            Return New Point3D(Me)
        End Function


        ''' <summary>
        ''' Gibt den LinearInterpolatedVector zurück
        ''' </summary>
        Public Function LinearInterpolatedVector(ByVal Hi As Point3D, ByVal alpha As Double) As Point3D

            ' alpha 0 returns this point and 1 returns Hi. Alpha is not clamped, so values outside
            ' 0..1 extrapolate. From (0,0,0) to (10,0,0), alpha 0.25 gives (2.5,0,0).
            Return New Point3D(x + (Hi.x - x) * alpha, y + (Hi.y - y) * alpha, z + (Hi.z - z) * alpha)

        End Function

        ''' <summary>
        ''' Abstand zwischen Points
        ''' </summary>
        Public Function DistanceBetweenPoints(ByRef b As Point3D) As Double
            Dim dx As Double = x - b.x
            Dim dy As Double = y - b.y
            Dim dz As Double = z - b.z

            Return System.Math.Sqrt(dx * dx + dy * dy + dz * dz)
        End Function

        ''' <summary>
        ''' Kreuzprodukt
        ''' </summary>
        Public Function Cross(ByRef b As Point3D) As Point3D
            ' Right-handed: (1,0,0) cross (0,1,0) gives (0,0,1). Swapping the operands flips the
            ' sign.
            Return New Point3D(y * b.z - z * b.y, z * b.x - x * b.z, x * b.y - y * b.x)
        End Function
        ''' <summary>
        ''' negatives Vector3D
        ''' </summary>
        Public Shared Operator -(ByVal pPoint As Point3D) As Point3D

            Return New Point3D(-pPoint.x, -pPoint.y, -pPoint.z)

        End Operator


        ''' <summary>
        ''' Normalize a Vector3D
        ''' </summary>
        Public Sub NormalizeMe()
            Dim len As Double = Length

            ' A zero-length vector is left as it is.
            If len <> 0.0 Then
                x = x / len
                y = y / len
                z = z / len
            End If
        End Sub

        ''' <summary>
        ''' return true when all values are equal
        ''' </summary>
        ''' <param name="a">point 1</param>
        ''' <param name="b">point 2</param>
        ''' <remarks>
        ''' the default tolerance is used to set when two floats are considered equals
        ''' </remarks>
        Public Shared Operator =(ByVal a As Point3D, ByVal b As Point3D) As Boolean

            ' The tolerance applies per axis, not to the distance. Two points can therefore differ
            ' by DEF_TOL on every axis and still be equal. This relation is not transitive.
            Return _
                (System.Math.Abs(a.x - b.x) <= GeometryConstants.DEF_TOL _
                And System.Math.Abs(a.y - b.y) <= GeometryConstants.DEF_TOL _
                And System.Math.Abs(a.z - b.z) <= GeometryConstants.DEF_TOL)

        End Operator


        ''' <summary>
        ''' retourn true if at least one of the values are different
        ''' </summary>
        ''' <param name="a">point 1</param>
        ''' <param name="b">point 2</param>
        ''' <remarks>
        ''' the default tolerance is used to set when two floats are considered equals
        ''' </remarks>
        Public Shared Operator <>(ByVal a As Point3D, ByVal b As Point3D) As Boolean

            ' Exact negation of the = operator, using the same per-axis tolerance.
            Return _
                (System.Math.Abs(a.x - b.x) > GeometryConstants.DEF_TOL _
                Or System.Math.Abs(a.y - b.y) > GeometryConstants.DEF_TOL _
                Or System.Math.Abs(a.z - b.z) > GeometryConstants.DEF_TOL)

        End Operator

        ''' <summary>
        ''' Das Plus Zeichen
        ''' </summary>
        Public Shared Operator +(ByVal a As Point3D, ByVal b As Point3D) As Point3D

            Return New Point3D(a.x + b.x, a.y + b.y, a.z + b.z)

        End Operator

        ''' <summary>
        ''' Das Minus Zeichen
        ''' </summary>
        Public Shared Operator -(ByVal a As Point3D, ByVal b As Point3D) As Point3D

            Return New Point3D(a.x - b.x, a.y - b.y, a.z - b.z)

        End Operator

        ''' <summary>
        ''' Mal Zeichen Overload
        ''' </summary>
        Public Shared Operator *(ByVal a As Point3D, ByVal Factor As Double) As Point3D

            Return New Point3D(Factor * a.x, Factor * a.y, Factor * a.z)

        End Operator

        ''' <summary>
        ''' Skalarprodukt
        ''' </summary>
        Public Shared Operator *(ByVal a As Point3D, ByVal b As Point3D) As Double

            ' Dot product. It is zero for perpendicular vectors and equals SquaredLength when a
            ' and b are the same.
            Return (a.x * b.x) + (a.y * b.y) + (a.z * b.z)

        End Operator


        Public Property x As Double
        Public Property y As Double
        Public Property z As Double
    End Class
End Namespace
