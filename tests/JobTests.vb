' One test a job (../shared/JOBS.md), through the plug-in as the stand-in host loads and runs it.
Public Class JobTests
    ''' <summary>
    ''' One loopback licence server on a free port, started once when the class is first used and
    ''' shared by every test, so all tests record into the same Requests list.
    ''' </summary>
    Private Shared ReadOnly server As StandIn.LicenceServer = StartLicenceServer()
    Private ReadOnly host As New StandIn.Host(GetType(protectPLST).Assembly)
    Private ReadOnly protect As New protectPLST

    Public Sub New()
        ' Each test starts unlinked from any earlier host. Requests is cleared under its lock
        ' because the server thread adds to it at the same time, so Asked sees only this test's
        ' requests.
        TheApp.Close()
        SyncLock server.Requests
            server.Requests.Clear()
        End SyncLock
    End Sub

    Private Shared Function StartLicenceServer() As StandIn.LicenceServer
        Dim started As New StandIn.LicenceServer(0)
        started.Start()
        ' The plug-in's HTTP requests go through this server as a proxy, so each full URL arrives
        ' in a request line and draws 403.
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", started.Port)
        Return started
    End Function

    ''' <summary>
    ''' A substring match against every recorded request line. For example, "/data/srokeng.txt"
    ''' matches any proxied GET line that contains that path.
    ''' </summary>
    Private Shared Function Asked(path As String) As Boolean
        SyncLock server.Requests
            Return server.Requests.Exists(Function(line) line.Contains(path))
        End SyncLock
    End Function

    <Fact>
    Public Sub J1_SpOrderTrialPolyOpensTheOrderDialogWithTheRequestCode()
        Dim expected = protect.ellenor() & "-BricsCAD-PS20"
        Dim shown As New List(Of String)
        ' While Run has the order dialog open, this 200 ms timer finds the dialog. It copies the
        ' text of its four named controls and closes it, which lets Run return.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                For Each form As Form In Application.OpenForms
                    If TypeOf form Is protectRENDELPLST Then
                        timer.Stop()
                        For Each name In {"Label1", "Label15", "TextBox9", "TextBox11"}
                            shown.Add(form.Controls(name).Text)
                        Next
                        form.Close()
                        Exit For
                    End If
                Next
            End Sub
        timer.Start()
        Assert.True(host.Run("SpOrderTrialPoly"))
        timer.Dispose()
        ' All four controls must show the same code, ellenor's result followed by
        ' "-BricsCAD-PS20".
        Assert.Equal({expected, expected, expected, expected}, shown)
    End Sub

    <Fact>
    Public Sub J2_InitializeLinksToTheRunningHostOnly()
        Dim running = BricscadApp.AcadApplication.Running
        BricscadApp.AcadApplication.Running = Nothing
        Assert.False(TheApp.Initialize())
        BricscadApp.AcadApplication.Running = running
        Assert.True(TheApp.Initialize())
        TheApp.Close()
        Assert.Null(TheApp.Acad)
        Assert.True(TheApp.Initialize())
        Assert.Same(running, TheApp.Acad)
        Assert.Same(running.ActiveDocument, protect.AcadThisDrawing())
    End Sub

    <Fact>
    Public Sub J3_RequestCodeComesFromTheHardwareDescription()
        ' These values overwrite whatever Fill wrote, since Fill only sets values that are absent,
        ' so the expected code depends on these values alone.
        Using system = Registry.LocalMachine.CreateSubKey("HARDWARE\DESCRIPTION\System"),
              processor = Registry.LocalMachine.CreateSubKey("HARDWARE\DESCRIPTION\System\CentralProcessor\0")
            system.SetValue("SystemBiosVersion", {"ACME - 42", "V1.5"}, RegistryValueKind.MultiString)
            system.SetValue("Capabilities", 12345, RegistryValueKind.DWord)
            processor.SetValue("Identifier", "x86 Family 6 Model 85 Stepping 7")
            processor.SetValue("FeatureSet", 777, RegistryValueKind.DWord)
            processor.SetValue("VendorIdentifier", "GenuineIntel")
            ' Worked out by hand from the description above.
            Assert.Equal("h5F-YCC-CYT-tQB-EaF", protect.ellenor())
            ' Changing only the vendor must change the code, so the vendor string takes part in
            ' it.
            processor.SetValue("VendorIdentifier", "AuthenticAMD")
            Assert.NotEqual("h5F-YCC-CYT-tQB-EaF", protect.ellenor())
        End Using
    End Sub

    <Fact>
    Public Sub J4_LicenceFileWithoutAValidKeyIsRefused()
        Dim folder = Path.GetDirectoryName(New Uri(GetType(protectPLST).Assembly.CodeBase).LocalPath)
        Dim current = Environment.CurrentDirectory
        ' The plug-in reads its folder from CodeBase as Windows writes it, which here leaves the
        ' path relative: from the root it names the plug-in's folder.
        Environment.CurrentDirectory = "/"
        Try
            ' Both this five-line file and a missing file must be refused.
            File.WriteAllLines(Path.Combine(folder, "licence.txt"), {"0203", "x", "A", "B", "C"})
            Assert.False(protect.KG_ellenorok("licence.txt"))
            Assert.False(protect.KG_ellenorok("no-such-licence.txt"))
        Finally
            Environment.CurrentDirectory = current
        End Try
    End Sub

    <Fact>
    Public Sub J5_OnlineCheckIsRefusedByTheLicenceServer()
        ' Because the server refuses every request, the online check returns False after asking
        ' for srokeng.txt.
        Assert.False(protect.KG_ellenorokNET())
        Assert.True(Asked("/data/srokeng.txt"))
    End Sub

    <Fact>
    Public Sub J6_KillSwitchFollowsTheDrawingMark()
        Assert.True(protect.KG_ellenorokNETkill())
        Assert.True(Asked("/data/srokeng.txt"))
        ' Before this line the kill check gives True. Once MTJIGSTRING holds "ABCD", it gives
        ' False.
        BricscadApp.AcadApplication.Running.ActiveDocument.SetVariable("MTJIGSTRING", "ABCD")
        Assert.False(protect.KG_ellenorokNETkill())
    End Sub

    <Fact>
    Public Sub J7_ActivationMarkIsSetOnlyByItsWord()
        ' Both deletes pass False, so a missing key raises no error. This resets the mark to its
        ' unset word. Then only "LOFASZ" changes it, and "OTHER" does not.
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\CAD Soft", False)
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\Microsoft\CTF\TIP\{3D544161-E118-4F94-80B2-1EFF5419F5CC}", False)
        Assert.Equal("KACSAMADAR", protect.KG_SYSF())
        protect.KG_SYS("OTHER")
        Assert.Equal("KACSAMADAR", protect.KG_SYSF())
        protect.KG_SYS("LOFASZ")
        Assert.Equal("VIZILO", protect.KG_SYSF())
    End Sub

    <Fact>
    Public Sub J8_RequestCodeIsSentToTheLicenceServer()
        protect.phprequestki()
        ' The trailing space is the one before the HTTP version in the request line, so the query
        ' must end right after "-PS20".
        Assert.True(Asked("/data/rcode.php?rcod=" & protect.ellenor() & "-PS20 "))
    End Sub

    <Fact>
    Public Sub J9_RefusedTrialRegistrationRegistersNothing()
        ' Since the srokeng.txt fetch is refused, trialeng.php must never be requested.
        protect.trialbeirphpba(protect.ellenor())
        Assert.True(Asked("/data/srokeng.txt"))
        Assert.False(Asked("trialeng.php"))
    End Sub
End Class
