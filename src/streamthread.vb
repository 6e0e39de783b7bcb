''' <summary>
''' Runs a sound job on a thread of its own and hands the changed sound file back to the caller.
''' </summary>
Public Class streamthread
    Public Delegate Sub soundjob(ByRef file As Object)

    Public Sub callthis(ByVal work As soundjob, ByVal name As String, ByRef file As Object)
        Dim changed As Object = file
        Dim t As New System.Threading.Thread(Sub() work(changed))
        t.Name = name
        t.Start()
        t.Join()
        file = changed
    End Sub
End Class
