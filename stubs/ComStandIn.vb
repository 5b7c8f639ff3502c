' Stand-in for COM's GetObject, which Mono lacks ("Cannot create ActiveX component."). This module
' lies in the global namespace, so the unchanged call GetObject(, "BricsCadApp.AcadApplication") in
' TheApp finds it before Microsoft.VisualBasic's: it hands back the running stand-in host, and throws
' as Visual Basic's does when none runs.
Public Module ComStandIn
    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        If PathName Is Nothing AndAlso String.Equals([Class], "BricsCadApp.AcadApplication", StringComparison.OrdinalIgnoreCase) _
            AndAlso BricscadApp.AcadApplication.Running IsNot Nothing Then
            Return BricscadApp.AcadApplication.Running
        End If
        Throw New Exception("Cannot create ActiveX component.")
    End Function
End Module
