' 3x3 grid of doubles, zero on creation, with bounds-checked element access and text formatting.
' Reads outside 0..2 on either index return 0 and writes there are ignored, so the indexer raises
' no index error.
Option Explicit On
Option Strict On

Namespace Geometry
''' <summary>
''' Representation of 3x3 Matrix
''' </summary>
''' <remarks></remarks>
Public Class Matrix2D
    Private _Matrix(2, 2) As Double
    ''' <summary>
    ''' Constructor sets all values to 0
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Read access to Matrix elements
    ''' </summary>
    ''' <param name="a">x-Index</param>
    ''' <param name="b">y-Index</param>
    ''' <value>0..2 | 0..2</value>
    Default Public Property Element(ByVal a As Short, ByVal b As Short) As Double
        Get
            If ((a >= 0) And (a <= 2) And (b >= 0) And (b <= 2)) Then
                Return _Matrix(a, b)
            End If
            Return 0
        End Get
        Set(ByVal Value As Double)
            If ((a >= 0) And (a <= 2) And (b >= 0) And (b <= 2)) Then
                _Matrix(a, b) = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Multiline output pads each cell to the widest formatted value plus one space so columns line
    ''' up: a widest "-12.50" gives width 7, and "1.00" gets three spaces. The single-line form is
    ''' {{a:b:c}{...}{...}}.
    ''' </summary>
    Public Function ToStringFormat(ByVal Format As String, ByVal Multiline As Boolean) As String
        Dim sBuilder As New System.Text.StringBuilder
        Dim sTemp As String
        Dim Mlen As Integer

        If Multiline Then
            sBuilder = New System.Text.StringBuilder
            Mlen = 0
            ' The outer loop runs over the second index, so each printed row holds the entries
            ' that share it.
            For y As Short = 0 To 2
                For x As Short = 0 To 2
                    If _Matrix(x, y).ToString(Format).Length > Mlen Then Mlen = _Matrix(x, y).ToString(Format).Length
                Next
            Next

            Mlen = Mlen + 1

            For y As Short = 0 To 2
                For x As Short = 0 To 2
                    sTemp = _Matrix(x, y).ToString(Format)
                    sBuilder.Append(sTemp)
                    sBuilder.Append(" "c, Mlen - sTemp.Length)
                Next
                sBuilder.AppendLine()
            Next
            Return sBuilder.ToString
        Else
            sBuilder.Append("{")
            For y As Short = 0 To 2
                sBuilder.Append("{")
                For x As Short = 0 To 2
                    sBuilder.Append(_Matrix(x, y).ToString(Format))
                    If (x < 2) Then sBuilder.Append(":")
                Next
                sBuilder.Append("}")
            Next
            sBuilder.Append("}")
            Return sBuilder.ToString
        End If

    End Function
End Class
End Namespace
