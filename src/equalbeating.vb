''' <summary>
''' Two tones beat at the rate of their difference.
''' </summary>
Public Class equalbeating
    ''' <summary>True when both neighbouring pairs beat alike: the larger rate over the smaller is below compnumber.</summary>
    Public Function equalbeat(ByVal a As Single, ByVal b As Single, ByVal c As Single, ByVal compnumber As Single) As Boolean
        Dim rate1 As Single = Math.Abs(b - a)
        Dim rate2 As Single = Math.Abs(c - b)
        Return Math.Max(rate1, rate2) / Math.Min(rate1, rate2) < compnumber
    End Function
End Class
