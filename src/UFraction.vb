''' <summary>
''' This class represents an unsigned fraction.
''' </summary>
Public Class UFraction
    Private _numer As UInteger
    Private _denom As UInteger

    Public Sub New(numer As UInteger, denom As UInteger)
        _numer = numer
        _denom = denom
    End Sub

    Public Overrides Function ToString() As String
        ' A zero denominator is treated as 1 for display only, so 5/0 prints 5; the stored fields
        ' never change.
        Dim numer As UInteger = _numer, denom As UInteger = If(_denom = 0, 1, _denom)
        Reduce(numer, denom)
        If numer = 0 Then
            Return "0"
        ElseIf denom = 1 Then
            Return numer & ""
        Else
            Return numer & "/" & denom
        End If
    End Function

    Private Shared Sub Reduce(ByRef numer As UInteger, ByRef denom As UInteger)
        ' A zero numerator is skipped because GCD with a 0 argument would never leave its
        ' subtraction loop.
        If numer <> 0 Then
            Dim commonDivisor As UInteger = GCD(numer, denom)
            numer = numer / commonDivisor
            denom = denom / commonDivisor
        End If
    End Sub

    ''' <summary>
    ''' Subtractive Euclid: 6 and 4 become 2 and 4, then 2 and 2, returning 2, so 6/4 prints as 3/2.
    ''' </summary>
    Private Shared Function GCD(num1 As UInteger, num2 As UInteger) As UInteger
        While num1 <> num2
            If num1 > num2 Then
                num1 -= num2
            Else
                num2 -= num1
            End If
        End While
        Return num1
    End Function
End Class
