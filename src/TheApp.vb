''' <summary>
''' Keeps one shared BricsCAD application handle, which Initialize attaches on demand and Close
''' releases.
''' </summary>
Public Class TheApp
    Public Shared Acad As BricscadApp.IAcadApplication

    Public Shared Function Initialize() As Boolean
        Try
            ' GetObject without a path only attaches to a running instance; if that fails,
            ' Initialize returns False.
            If IsNothing(Acad) Then Acad = GetObject(, "BricsCadApp.AcadApplication")
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    Public Shared Sub Close()
        Acad = Nothing
    End Sub
End Class
