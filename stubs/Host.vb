' Stand-in for the host's part of a start (BricsCAD is not rebuilt): it brings up the stand-in
' application, registered as the running instance for GetObject, loads the plug-in, finds its
' <CommandMethod> methods and runs each command typed at the Command: prompt until input ends.
' With "--licence-server PORT" it runs the licence server's stand-in instead.
Namespace StandIn
    Public Class Host
        Private ReadOnly commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)

        ' Writes the registry's Windows contents, starts the stand-in application and loads the plug-in.
        Public Sub New(plugin As Assembly)
            WindowsRegistry.Fill()
            BricscadApp.AcadApplication.Running = New BricscadApp.AcadApplication
            For Each type In plugin.GetTypes()
                For Each method In type.GetMethods()
                    Dim command = method.GetCustomAttribute(Of Teigha.Runtime.CommandMethodAttribute)()
                    If command IsNot Nothing Then commands(command.GlobalName) = method
                Next
            Next
        End Sub

        ' Runs a command by its name; False when the plug-in has no such command.
        Public Function Run(name As String) As Boolean
            Dim method As MethodInfo = Nothing
            If Not commands.TryGetValue(name, method) Then Return False
            method.Invoke(If(method.IsStatic, Nothing, Activator.CreateInstance(method.DeclaringType)), Nothing)
            Return True
        End Function

        <STAThread>
        Public Shared Sub Main(args As String())
            If args.Length = 2 AndAlso args(0) = "--licence-server" Then
                Dim server As New LicenceServer(Integer.Parse(args(1)))
                Console.WriteLine("Licence server stand-in on 127.0.0.1:" & server.Port & ", refusing every request.")
                server.Serve()
                Return
            End If
            Dim plugin = If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TelvaDex.dll"))
            Dim host As New Host(Assembly.LoadFrom(plugin))
            Do
                Console.Write("Command: ")
                Dim line = Console.ReadLine()
                If line Is Nothing Then Exit Do
                line = line.Trim()
                If line = "" Then Continue Do
                Try
                    If Not host.Run(line) Then Console.WriteLine("Unknown command """ & line & """.")
                Catch ex As TargetInvocationException
                    Console.WriteLine(line & " failed: " & ex.InnerException.Message)
                End Try
            Loop
        End Sub
    End Class
End Namespace
