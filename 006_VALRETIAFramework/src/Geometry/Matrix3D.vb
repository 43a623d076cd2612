' 4x4 grid of doubles, zero on creation, that can be reset to identity, read and written through
' bounds-checked indices, printed, and multiplied. New leaves every element 0, so ToUnit is needed
' for an identity start.
Option Explicit On
Option Strict On
Namespace Geometry
''' <summary>
''' Representation of 4x4 Matrix
''' </summary>
Public Class Matrix3D
    Private _Matrix(3, 3) As Double
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Set values to unit matrix
    ''' </summary>
    Public Sub ToUnit()
        ' Overwrites every element, so earlier contents are discarded.
        For y As Short = 0 To 3
            For x As Short = 0 To 3
                If (x = y) Then
                    _Matrix(x, y) = 1
                Else
                    _Matrix(x, y) = 0
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Read access to Matrix elements
    ''' </summary>
    ''' <param name="a">x-Index</param>
    ''' <param name="b">y-Index</param>
    ''' <value>0..3 | 0..3</value>
    Default Public Property Element(ByVal a As Short, ByVal b As Short) As Double
        Get
            ' Indices outside 0..3 read as 0, and writes to them are dropped without error.
            If ((a >= 0) And (a <= 3) And (b >= 0) And (b <= 3)) Then
                Return _Matrix(a, b)
            End If
            Return 0
        End Get
        Set(ByVal Value As Double)
            If ((a >= 0) And (a <= 3) And (b >= 0) And (b <= 3)) Then
                _Matrix(a, b) = Value
            End If
        End Set
    End Property
    Public Overrides Function ToString() As String
        Dim s As String

        s = "{"
        ' Groups are written per second index, with the first index varying inside each, the same
        ' order ToStringFormat uses; under the row-first convention of operator * each brace group
        ' is a column.
        For y As Short = 0 To 3
            s = s + "{"
            For x As Short = 0 To 3
                s = s + _Matrix(x, y).ToString()
                If (x < 3) Then
                    s = s + ":"
                End If
            Next
            s = s + "}"
        Next
        s += "}"
        Return s
    End Function
    Public Function ToStringFormat(ByVal Format As String, ByVal Multiline As Boolean) As String
        Dim sBuilder As New System.Text.StringBuilder
        Dim sTemp As String
        Dim Mlen As Integer

        If Multiline Then
            sBuilder = New System.Text.StringBuilder
            Mlen = 0
            For y As Short = 0 To 3
                For x As Short = 0 To 3
                    If _Matrix(x, y).ToString(Format).Length > Mlen Then Mlen = _Matrix(x, y).ToString(Format).Length
                Next
            Next

            ' Width is the longest formatted entry plus one, so every cell ends with at least one
            ' space.
            Mlen = Mlen + 1

            For y As Short = 0 To 3
                For x As Short = 0 To 3
                    sTemp = _Matrix(x, y).ToString(Format)
                    sBuilder.Append(sTemp)
                    sBuilder.Append(" "c, Mlen - sTemp.Length)
                Next
                sBuilder.AppendLine()
            Next
            Return sBuilder.ToString
        Else
            sBuilder.Append("{")
            For y As Short = 0 To 3
                sBuilder.Append("{")
                For x As Short = 0 To 3
                    sBuilder.Append(_Matrix(x, y).ToString(Format))
                    If (x < 3) Then sBuilder.Append(":")
                Next
                sBuilder.Append("}")
            Next
            sBuilder.Append("}")
            Return sBuilder.ToString
        End If

    End Function
    ''' <summary>
    ''' Element (x,y) is the sum over i of a(x,i)·b(i,y), the usual product with the first index as
    ''' row, so a*b and b*a generally differ. The result goes into a new matrix and a and b are left
    ''' as they were, so m * m is fine.
    ''' </summary>
    Public Overloads Shared Operator *(ByVal a As Matrix3D, ByVal b As Matrix3D) As Matrix3D
        Dim c As New Matrix3D
        For y As Short = 0 To 3
            For x As Short = 0 To 3
                c._Matrix(x, y) = 0
                For i As Short = 0 To 3
                    c._Matrix(x, y) += a._Matrix(x, i) * b._Matrix(i, y)
                Next
            Next
        Next
        Return c
    End Operator
End Class
End Namespace
