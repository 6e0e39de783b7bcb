''' <summary>
''' Finds clusters of stacked seconds among three neighbouring notes.
''' </summary>
Public Class clusterchord
    ''' <summary>The ratio between two notes, the larger over the smaller.</summary>
    Public Function flip(ByVal a As Single, ByVal b As Single) As Single
        If a > b Then Return a / b
        Return b / a
    End Function

    ''' <summary>True when each neighbouring step is narrower than a minor third (1.15).</summary>
    Public Function check(ByVal a As Single, ByVal b As Single, ByVal c As Single) As Boolean
        Return flip(a, b) < 1.15 AndAlso flip(b, c) < 1.15
    End Function
End Class
