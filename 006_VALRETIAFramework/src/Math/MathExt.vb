' Compares doubles with a caller-supplied tolerance, for interval membership and for equality.
Namespace Math
    Public Module MathExt
        ''' <summary>
        ''' check if a value is between min and max
        ''' </summary>
        Public Function IsInIntervall(ByVal Number As Double, ByVal Min As Double, ByVal Max As Double, ByVal CompareTolerance As Double) As Boolean
            Dim d As Double

            ' A number past Max or Min still counts as inside when it lies less than
            ' CompareTolerance beyond that bound: Number 5.0000001 with Max 5 and tolerance
            ' 0.000001 gives d = -0.0000001, so the result is True.
            d = Max - Number
            If d > 0 Then
                d = Number - Min
                If d > 0 Then
                    Return True
                Else
                    Return System.Math.Abs(d) < CompareTolerance
                End If
            Else
                Return System.Math.Abs(d) < CompareTolerance
            End If
        End Function

        ''' <summary>
        ''' Check for equalness with tolerance
        ''' </summary>
        Public Function EqualWithTolerance(ByVal Val1 As Double, ByVal Val2 As Double, ByVal CompareTolerance As Double) As Boolean

            ' The comparison is strict, so a tolerance of zero gives False even for identical
            ' values.
            Return System.Math.Abs(Val1 - Val2) < CompareTolerance

        End Function
    End Module
End Namespace
