Imports System.Management
Imports System.IO
Imports System.Net
Imports Teigha.Runtime
Imports System.Reflection
Imports Microsoft.Win32

''' <summary>
''' Each public check recomputes the machine code from scratch, so results follow whatever the
''' registry and network adapters hold at call time; igenylokod is the only field.
''' </summary>
Public Class protectPLST

    ''' <summary>
    ''' Overwritten by KG_SystemBiosVersionJPG on every ellenor call with the 19-character code
    ''' before any MAC part is added; no method shown here reads it back.
    ''' </summary>
    Dim igenylokod As String

    ''' <summary>
    ''' Initializes TheApp before touching the host, then tries to bring the host window to the
    ''' front, ignoring any failure there; callers assign the Object result to an AcadDocument to
    ''' read or set system variables.
    ''' </summary>
    Function AcadThisDrawing() As Object
        TheApp.Initialize()
        Dim oDoc As BricscadApp.AcadDocument = TheApp.Acad.Application.ActiveDocument
        Try
            AppActivate(TheApp.Acad.Application.Caption)
        Catch ex As Exception

        End Try
        Return oDoc
    End Function

    ''' <summary>
    ''' Picks 15 characters at fixed relative positions of the two inputs into five groups of three
    ''' joined by dashes, then shifts each character. KG_SzoBe is the BIOS and capabilities text,
    ''' KG_szobe1 the processor text. Each position is Fix(length * percent / 100), raised to at
    ''' least 1; for a 40-character KG_SzoBe the 75 gives position 30. Mid returns an empty string
    ''' past the end, so short or empty inputs give a shorter code.
    ''' </summary>
    Private Function KG_SystemBiosVersionJPG(ByVal KG_SzoBe As String, ByVal KG_szobe1 As String)
        Dim Kspo1 As Integer = 75
        Dim Kspo2 As Integer = 45
        Dim Kspo3 As Integer = 25
        Dim Kspo4 As Integer = 10
        Dim Kspo5 As Integer = 40
        Dim Kspo6 As Integer = 55
        Dim Kspo7 As Integer = 4
        Dim Kspo7k As Integer = 1
        Dim Kspo8 As Integer = 66
        Dim Kspo9 As Integer = 67
        Dim Kspo10 As Integer = 84
        Dim Kspo11 As Integer = 104
        Dim Kspo12 As Integer = 30
        Dim Kspo13 As Integer = 55
        Dim Kspo14 As Integer = 20
        Dim KG_masodik As String
        KG_masodik = ""
        Dim KG_SzoHossz As Integer
        KG_SzoHossz = KG_SzoBe.Length
        Dim KG_SzoHossz2 As Integer
        KG_SzoHossz2 = KG_szobe1.Length
        Dim KG_lepes As Integer
        ' Middle character of the processor text; a length of 1 gives Fix(0.5) = 0, which the
        ' clamp turns into 1.
        KG_lepes = Fix(KG_SzoHossz2 / 2)
        If (KG_lepes < 1) Then KG_lepes = 1
        KG_masodik = KG_masodik & Mid(KG_szobe1, KG_lepes, 1)
        KG_lepes = Fix(KG_SzoHossz * Kspo1 / 100)
        If (KG_lepes < 1) Then KG_lepes = 1
        KG_masodik = KG_masodik & Mid(KG_SzoBe, KG_lepes, 1)
        KG_lepes = Fix(KG_SzoHossz * Kspo2 / 100)
        If (KG_lepes < 1) Then KG_lepes = 1
        KG_masodik = KG_masodik & Mid(KG_SzoBe, KG_lepes, 1)
        KG_masodik = KG_masodik & "-"
        KG_lepes = Fix(KG_SzoHossz * Kspo3 / 100)
        If (KG_lepes < 1) Then KG_lepes = 1
        KG_masodik = KG_masodik & Mid(KG_SzoBe, KG_lepes, 1)
        ' First character of the processor text, with no scaling.
        KG_lepes = Fix(1)
        If (KG_lepes < 1) Then KG_lepes = 1
        KG_masodik = KG_masodik & Mid(KG_szobe1, KG_lepes, 1)
        KG_lepes = Fix(KG_SzoHossz * Kspo4 / 100)
        If (KG_lepes < 1) Then KG_lepes = 1
        KG_masodik = KG_masodik & Mid(KG_SzoBe, KG_lepes, 1)
        KG_masodik = KG_masodik & "-"
        KG_lepes = Fix(KG_SzoHossz * Kspo5 / 100)
        If (KG_lepes < 1) Then KG_lepes = 1
        KG_masodik = KG_masodik & Mid(KG_SzoBe, KG_lepes, 1)
        KG_lepes = Fix(KG_SzoHossz * Kspo6 / 100)
        If (KG_lepes < 1) Then KG_lepes = 1
        KG_masodik = KG_masodik & Mid(KG_SzoBe, KG_lepes, 1)

        ' Length * 4 / 5 is the 80% point; for a 10-character processor text this picks position
        ' 8.
        KG_lepes = Fix(KG_SzoHossz2 * Kspo7 / 5)
        If (KG_lepes < 1) Then KG_lepes = 1
        KG_masodik = KG_masodik & Mid(KG_szobe1, KG_lepes, 1)
        KG_masodik = KG_masodik & "-"
        ' One third of the processor text length, e.g. position 3 for a length of 10.
        KG_lepes = Fix(KG_SzoHossz2 * Kspo7k / 3)
        If (KG_lepes < 1) Then KG_lepes = 1
        KG_masodik = KG_masodik & Mid(KG_szobe1, KG_lepes, 1)

        KG_lepes = Fix(KG_SzoHossz * Kspo8 / 100)
        If (KG_lepes < 1) Then KG_lepes = 1
        KG_masodik = KG_masodik & Mid(KG_SzoBe, KG_lepes, 1)

        ' Last character of KG_SzoBe.
        KG_lepes = Fix(KG_SzoHossz)
        If (KG_lepes < 1) Then KG_lepes = 1
        KG_masodik = KG_masodik & Mid(KG_SzoBe, KG_lepes, 1)
        KG_masodik = KG_masodik & "-"

        KG_lepes = Fix(KG_SzoHossz * Kspo12 / 100)
        If (KG_lepes < 1) Then KG_lepes = 1
        KG_masodik = KG_masodik & Mid(KG_SzoBe, KG_lepes, 1)
        KG_lepes = Fix(KG_SzoHossz * Kspo13 / 100)
        If (KG_lepes < 1) Then KG_lepes = 1
        KG_masodik = KG_masodik & Mid(KG_SzoBe, KG_lepes, 1)
        KG_lepes = Fix(KG_SzoHossz * Kspo14 / 100)
        If (KG_lepes < 1) Then KG_lepes = 1
        KG_masodik = KG_masodik & Mid(KG_SzoBe, KG_lepes, 1)

        Dim II As Integer
        Dim z As Integer
        Dim KG_keres As String

        KG_keres = ""
        Dim mehet As String
        Dim Hosszkulcskod As Integer
        Hosszkulcskod = KG_masodik.Length
        ' II counts dashes as well, so each group's characters shift by their absolute position in
        ' the 19-character string, not by their position within the group.
        For II = 1 To Hosszkulcskod
            mehet = "NEM"
            If Mid(KG_masodik, II, 1) <> "-" Then
                z = Asc(Mid(KG_masodik, II, 1))
                ' The shift is II - 2, plus 4 more past position 6; a 'B' at II = 2 stays 66 and
                ' is kept, while a 'z' at II = 8 becomes 122 + 6 + 4 = 132.
                z = z + II - 2

                If II > 6 Then z += 4

                ' Only the digits 1 to 9 and ASCII letters survive as they are, so the result
                ' never contains '0' or punctuation and KG_Convstringok later strips only the
                ' dashes.
                If (49 <= z) And (z <= 57) Then
                    KG_keres += Chr(z)
                    mehet = "OK"
                End If
                If (65 <= z) And (z <= 90) Then
                    KG_keres += Chr(z)
                    mehet = "OK"
                End If
                If (97 <= z) And (z <= 122) Then
                    KG_keres += Chr(z)
                    mehet = "OK"
                End If
                ' Out-of-range codes fall into three buckets: up to 80 gives 67, 81 to 160 gives
                ' 84, and above 160 gives 104. An 'A' at II = 1 gives 64 and so becomes 67, and
                ' the 132 above becomes 84. The bucket values land outside the later ranges, so
                ' only one assignment applies.
                If (mehet = "NEM") Then
                    If (0 <= z) And (z <= 80) Then z = Kspo9
                    If (80 <= z) And (z <= 160) Then z = Kspo10
                    If ((160) <= z) Then z = Kspo11
                    KG_keres += Chr(z)
                End If
            Else
                KG_keres += "-"
            End If
        Next II

        KG_masodik = KG_keres

        igenylokod = KG_masodik
        Return KG_masodik


    End Function


    ''' <summary>
    ''' Drops every character found in the separator set, '0' included, then reverses what remains;
    ''' "12-0A." keeps "12A" and returns "A21".
    ''' </summary>
    Private Function KG_Convstringok(ByVal SzoBe As String)
        Dim j As Integer
        Dim KG_Szoke As String
        KG_Szoke = ""
        Dim KG_SzoKereso As String
        KG_SzoKereso = " -()/?:.,*<>@&;!+=[]{}0"
        Dim KG_SzoHossz As Integer
        KG_SzoHossz = SzoBe.Length
        For j = 1 To KG_SzoHossz
            If (KG_SzoKereso.Contains(Mid(SzoBe, j, 1))) Then
                '*********** nincs beleirva a kar ************

            Else
                '**************** beleirjuk *****************
                KG_Szoke = KG_Szoke + Mid(SzoBe, j, 1)

            End If
        Next
        KG_Szoke = StrReverse$(KG_Szoke)
        Return KG_Szoke
    End Function


    ''' <summary>
    ''' Hashes a machine code into a 12-character key. The code must have exactly 15 characters once
    ''' separators are dropped, and both forms of ellenor output (19 characters with four dashes)
    ''' satisfy this. For any other length the function returns Nothing.
    ''' </summary>
    Private Function KG_keygenok(ByVal KG_kodbe As String)
        Dim KG_valt As Double
        Dim KG_retval As String
        KG_valt = 0
        Dim i As Integer
        If (Len(KG_Convstringok(KG_kodbe))) = 15 Then
            '************************ unro kod leellenorzese ******************
            For i = 1 To 15
                ' KG_kodbe(i) uses the zero-based Chars indexer on the raw code, dashes included,
                ' so this sums characters 2 to 16 and later lines use the same zero-based indices.
                KG_valt = KG_valt + Asc(KG_kodbe(i))
            Next i
            '*****************************
            KG_valt = KG_valt / Asc(KG_kodbe(1)) / Asc(KG_kodbe(3)) / Asc(KG_kodbe(6))
            KG_valt = KG_valt * Asc(KG_kodbe(2)) * Asc(KG_kodbe(9))
            KG_valt = KG_valt * Asc(KG_kodbe(11)) * Asc(KG_kodbe(12)) * Asc(KG_kodbe(5)) * Asc(KG_kodbe(3))
            KG_valt = KG_valt * Asc(KG_kodbe(13)) * Asc(KG_kodbe(14))
            KG_valt = KG_valt * Asc(KG_kodbe(15)) + Asc(KG_kodbe(15))
            KG_valt = KG_valt * Asc(KG_kodbe(2)) / Asc(KG_kodbe(5)) * Asc(KG_kodbe(4)) + Asc(KG_kodbe(2))
            ' Ten fixed decimals give KG_Convstringok enough digits; it drops the point and every
            ' zero and reverses, so the decimals come first: 123.4560000000 becomes "654321".
            KG_retval = Format(KG_valt, "###0.0000000000")
            KG_retval = KG_Convstringok(KG_retval)

            ' Keeps the first 12 characters; a shorter remainder is returned at whatever length it
            ' has.
            KG_retval = Mid(KG_retval, 1, 12)

        Else


        End If

        Return KG_retval
    End Function


    ''' <summary>
    ''' Like KG_Convstringok, but each '0' is replaced by a letter counting down from code 88 rather
    ''' than dropped. The letter wraps back to 88 on reaching 66, so 22 letters rotate. "A0B0"
    ''' becomes "AXBW", which reversed is "WBXA".
    ''' </summary>
    Private Function KG_Convstring(ByVal SzoBe As String)

        Dim j As Integer
        Dim x As Integer
        x = 88

        Dim KG_Szoke As String
        KG_Szoke = ""
        Dim KG_SzoKereso As String
        KG_SzoKereso = " -()/?:.,*<>@&;!+=[]{}0"
        Dim KG_SzoHossz As Integer
        KG_SzoHossz = SzoBe.Length
        For j = 1 To KG_SzoHossz
            If (KG_SzoKereso.Contains(Mid(SzoBe, j, 1))) Then
                '*********** nincs beleirva a kar ************
                If Mid(SzoBe, j, 1) = "0" Then
                    KG_Szoke = KG_Szoke + Chr(x)
                    x = x - 1
                    If (x = 66) Then x = 88
                End If

            Else
                '**************** beleirjuk *****************
                KG_Szoke = KG_Szoke + Mid(SzoBe, j, 1)

            End If
        Next

        KG_Szoke = StrReverse$(KG_Szoke)
        Return KG_Szoke
    End Function

    ''' <summary>
    ''' Same as KG_Convstring but with no wrap, so the letter keeps counting down; a 12-digit MAC
    ''' has at most 12 zeros, which stops at code 77. "00:1A" gives "XW1A", which reversed is
    ''' "A1WX".
    ''' </summary>
    Private Function KG_ConvstringMAC(ByVal SzoBe As String)

        Dim j As Integer
        Dim x As Integer
        x = 88

        Dim KG_Szoke As String
        KG_Szoke = ""
        Dim KG_SzoKereso As String
        KG_SzoKereso = " -()/?:.,*<>@&;!+=[]{}0"
        Dim KG_SzoHossz As Integer
        KG_SzoHossz = SzoBe.Length
        For j = 1 To KG_SzoHossz
            If (KG_SzoKereso.Contains(Mid(SzoBe, j, 1))) Then
                '*********** nincs beleirva a kar ************
                If Mid(SzoBe, j, 1) = "0" Then
                    KG_Szoke = KG_Szoke + Chr(x)
                    x = x - 1
                End If

            Else
                '**************** beleirjuk *****************
                KG_Szoke = KG_Szoke + Mid(SzoBe, j, 1)

            End If
        Next

        KG_Szoke = StrReverse$(KG_Szoke)
        Return KG_Szoke
    End Function

    ''' <summary>
    ''' Builds the machine code. Converted BIOS version and Capabilities form the first input.
    ''' Converted processor Identifier, FeatureSet and VendorIdentifier form the second.
    ''' KG_SystemBiosVersionJPG combines the two, and a MAC suffix replaces the tail when an adapter
    ''' is found. merendelo, phprequestki and every check call it, so changing any step changes the
    ''' keys all of them compare.
    ''' </summary>
    Function ellenor()


        Dim myValue As String
        Dim work As String
        work = ""
        Dim myValue2 As String
        myValue2 = ""

        Dim localMachine As RegistryKey
        localMachine = Registry.LocalMachine

        Dim sk1 As RegistryKey
        sk1 = localMachine.OpenSubKey("HARDWARE\DESCRIPTION\System")
        Dim valueNames() As String = sk1.GetValueNames()
        Dim s As String

        Dim value() As String
        Dim num As Integer
        Dim capa As String
        Dim idx2 As Integer

        For Each s In valueNames
            If s = "SystemBiosVersion" Then
                ' SystemBiosVersion is stored as a multi-string value, so its parts are joined in
                ' order before conversion.
                value = CType(sk1.GetValue(s), String())
                num = UBound(value)
                For idx2 = 0 To num
                    work = work + value(idx2)

                Next idx2
                work = KG_Convstring(work)

            End If

        Next


        sk1 = localMachine.OpenSubKey("HARDWARE\DESCRIPTION\System")
        valueNames = sk1.GetValueNames

        For Each s In valueNames
            If s = "Capabilities" Then
                capa = sk1.GetValue(s)
                work = work & KG_Convstring(capa)
            End If

        Next


        sk1 = localMachine.OpenSubKey("HARDWARE\DESCRIPTION\System\CentralProcessor\0")
        Dim valueNames2() As String = sk1.GetValueNames

        For Each s In valueNames2
            If s = "Identifier" Then
                myValue2 = sk1.GetValue(s)
                myValue2 = KG_Convstring(myValue2)
            End If
        Next

        ' Without a processor Identifier the first input stands in, so KG_SystemBiosVersionJPG
        ' still gets non-empty text for its processor-based picks.
        If myValue2 = "" Then myValue2 = work


        Dim fs0 As String
        fs0 = ""
        sk1 = localMachine.OpenSubKey("HARDWARE\DESCRIPTION\System\CentralProcessor\0")
        Dim valueNames3() As String = sk1.GetValueNames

        For Each s In valueNames3
            If s = "FeatureSet" Then
                fs0 = sk1.GetValue(s)
                fs0 = KG_Convstring(fs0)

            End If
        Next

        myValue2 = myValue2 + fs0

        sk1 = localMachine.OpenSubKey("HARDWARE\DESCRIPTION\System\CentralProcessor\0")
        Dim valueNames4() As String = sk1.GetValueNames

        For Each s In valueNames4
            If s = "VendorIdentifier" Then
                fs0 = sk1.GetValue(s)
                fs0 = KG_Convstring(fs0)
            End If
        Next
        ' fs0 is reused, so a missing VendorIdentifier leaves the FeatureSet text in fs0 and it is
        ' appended a second time.
        myValue2 = myValue2 + fs0
        '*****

        myValue = KG_SystemBiosVersionJPG(work, myValue2)

        '*************************************
        Dim pcnt As Integer
        pcnt = 1
        Dim MANOM As String
        MANOM = ""

        ' Takes the MAC of the first adapter the WMI query returns with a non-null MacAddress;
        ' pcnt only guards that first pick. Any WMI failure is ignored and leaves MANOM empty, so
        ' the code keeps its registry-only form.
        Try
            Dim searcher As New Management.ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration")
            For Each queryObj As Management.ManagementObject In searcher.Get()
                Dim macrandom As String = queryObj.Item("MacAddress")
                If macrandom IsNot Nothing Then
                    If pcnt = 1 Then MANOM = macrandom
                    pcnt = pcnt + 1
                End If
            Next
        Catch ex As Exception

        End Try


        ' With a usable MAC, the first seven characters (two groups and their dash) are kept and
        ' the last three groups come from the converted MAC. "00:1A:2B:3C:4D:5E" converts to
        ' "E5D4C3B2A1WX", giving the groups E5D, 4C3 and B2A. The total stays at 19 characters
        ' with 15 non-dashes.
        If Not Len(MANOM) < 9 Then

            MANOM = KG_ConvstringMAC(MANOM)

            myValue = Mid(myValue, 1, 7)

            myValue = myValue & "-" & Mid(MANOM, 1, 3) & "-" & Mid(MANOM, 4, 3) & "-" & Mid(MANOM, 7, 3)
        End If

        '*************************************
        ellenor = myValue

    End Function

    ''' <summary>
    ''' Checks the key against a file next to the plugin assembly. The first line holds two 2-digit
    ''' numbers: the line where the key starts and how many lines it spans. The key is the first
    ''' character of each of those lines. Any read or parse error returns False.
    ''' </summary>
    Public Function KG_ellenorok(fname As String) As Object

        Dim KG_allapot As Boolean
        KG_allapot = False


        Try


            Dim executingAssembly As [Assembly]
            executingAssembly = [Assembly].GetExecutingAssembly()
            Dim Dir2 As String
            Dir2 = executingAssembly.CodeBase
            Dir2 = Mid(Dir2, 9, Dir2.LastIndexOf("/") - 7)
            Dim objReader As New StreamReader(Dir2 & fname)


            Dim i, z As Integer
            Dim KG_unro, KG_kod, kg_urn As String
            Dim sLine As String
            sLine = objReader.ReadLine()
            i = Int(Mid(sLine, 1, 2))
            z = Int(Mid(sLine, 3, 2))

            KG_allapot = False
            KG_unro = ellenor()
            KG_kod = KG_keygenok(KG_unro)
            kg_urn = ""

            For x As Integer = 2 To 100

                sLine = objReader.ReadLine()
                If x = i Then
                    For y As Integer = 1 To z
                        kg_urn = kg_urn + Mid(sLine, 1, 1)
                        sLine = objReader.ReadLine()
                    Next
                    x = 100
                End If

            Next

            objReader.Close()
            If KG_kod = kg_urn Then KG_allapot = True
        Catch ex As Exception
            KG_allapot = False
        End Try
        Return KG_allapot
    End Function

    ''' <summary>
    ''' Downloads the key list, whose lines are key;yyyymmdd. A matching key gives True, but a date
    ''' earlier than today shows the expiry message, returns False and stops matching later lines. A
    ''' matching line with a missing or non-numeric date stays True because that error is swallowed.
    ''' A failed download returns False.
    ''' </summary>
    Public Function KG_ellenorokNET() As Object

        Dim KG_allapot As Boolean
        KG_allapot = False
        Dim KG_szokereso As String
        Dim KG_unro, KG_kod As String
        Dim KGdatum As Integer
        Dim Serial As Integer

        Try

            Dim strUrlOne As String = "http://licensing.example/data/srokeng.txt"
            Dim client As New System.Net.WebClient()
            Dim stream As Stream = client.OpenRead(strUrlOne)
            Dim objReader As New StreamReader(stream)

            KG_allapot = False
            KG_unro = ellenor()
            KG_kod = KG_keygenok(KG_unro)

            Dim sLine As String = ""
            Dim arrText2 As Object
            sLine = objReader.ReadLine()
            Dim versionok As String
            versionok = "OK"

            Do Until sLine Is Nothing
                arrText2 = sLine.Split(";")
                KG_szokereso = arrText2(0)

                If versionok = "OK" Then
                    If KG_kod = KG_szokereso Then
                        KG_allapot = True

                        Try


                            ' arrText2(1) must be an integer in the same yyyymmdd form as
                            ' dateToszam so that integer order matches calendar order.
                            Serial = Convert.ToInt32(arrText2(1))

                            KGdatum = dateToszam()

                            If Serial < KGdatum Then
                                MsgBox("Your Trial Expired !!!")
                                versionok = "NEM"
                                KG_allapot = False

                            End If


                        Catch ex As Exception

                        End Try

                    End If
                End If


                'Continue to Read until you reach the end of the File
                sLine = objReader.ReadLine()
            Loop
            'Close the File
            objReader.Close()

        Catch ex As Exception
            KG_allapot = False
        End Try
        Return KG_allapot
    End Function

    ''' <summary>
    ''' Reads per-key flags from the same list. A line counts when it starts with the key and is
    ''' longer than it. KILL returns False and stores a marker in MTJIGSTRING. TILT returns False
    ''' for this call only, and LIVE overwrites the marker. A failed download leaves the result
    ''' True, but the final marker test still applies, so a stored KILL keeps failing this check
    ''' until a LIVE line replaces it.
    ''' </summary>
    Public Function KG_ellenorokNETkill() As Object


        Dim acaddok As BricscadApp.AcadDocument = AcadThisDrawing()
        Dim KG_allapot As Boolean
        KG_allapot = True

        Dim KG_unro, KG_kod As String
        Dim sor As String

        Try

            Dim strUrlOne As String = "http://licensing.example/data/srokeng.txt"
            Dim client As New System.Net.WebClient()
            Dim stream As Stream = client.OpenRead(strUrlOne)
            Dim objReader As New StreamReader(stream)

            KG_allapot = True
            KG_unro = ellenor()
            KG_kod = KG_keygenok(KG_unro)

            Dim sLine As String = ""
            sLine = objReader.ReadLine()


            Do Until sLine Is Nothing
                sor = sLine
                If KG_kod = Mid(sor, 1, KG_kod.Length) Then
                    If sor.Length = KG_kod.Length Then

                    Else
                        ' The tests run in this order on one line, so a line holding both KILL and
                        ' LIVE returns False now but leaves the LIVE marker for later calls.
                        If sor.Contains("KILL") Then
                            KG_allapot = False
                            acaddok.SetVariable("MTJIGSTRING", "ABCD")

                        End If
                        If sor.Contains("TILT") Then
                            KG_allapot = False
                        End If

                        If sor.Contains("LIVE") Then
                            acaddok.SetVariable("MTJIGSTRING", "abcd")
                        End If
                    End If


                End If
                'Continue to Read until you reach the end of the File
                sLine = objReader.ReadLine()
            Loop
            'Close the File
            objReader.Close()

        Catch ex As Exception
            KG_allapot = True
        End Try

        If acaddok.GetVariable("MTJIGSTRING") = "ABCD" Then KG_allapot = False
        Return KG_allapot
    End Function

    ''' <summary>
    ''' Host command that shows the order form with the request code: machine code, the host caption
    ''' text before its first dash, and the fixed suffix. Each of the four fields calls ellenor
    ''' again, so each pass rereads the registry and WMI.
    ''' </summary>
    <CommandMethod("SpOrderTrialPoly")>
    Public Sub merendelo()


        AcadThisDrawing()
        Dim Capt As String()
        Dim rendelScrin As New protectRENDELPLST
        Capt = TheApp.Acad.Caption.Split("-")


        rendelScrin.Label1.Text = ellenor().ToString & "-" & Capt(0) & "-PS20"
        rendelScrin.Label15.Text = ellenor().ToString & "-" & Capt(0) & "-PS20"
        rendelScrin.TextBox9.Text = ellenor().ToString & "-" & Capt(0) & "-PS20"
        rendelScrin.TextBox11.Text = ellenor().ToString & "-" & Capt(0) & "-PS20"

        rendelScrin.ShowDialog()

    End Sub


    ''' <summary>
    ''' Acts only when KG_mehet equals the fixed word tested below. It sets two drawing variables
    ''' and two current-user registry values, which KG_SYSF later requires exactly. The CAD Soft
    ''' steps sit outside the Try, so their failures reach the caller, while failures under the TIP
    ''' key are ignored.
    ''' </summary>
    Private Sub KG_SYS2(ByVal KG_mehet As String)
        Dim fProfile1 As String = "{3D544161-E118-4F94-80B2-1EFF5419F5CC}"
        Dim ertek As String
        ertek = "NEM"
        Dim acaddok As BricscadApp.AcadDocument = AcadThisDrawing()
        If KG_mehet = "LOFASZ" Then
            acaddok.SetVariable("POINTCLOUDPOINTMAX", 15000002)
            acaddok.SetVariable("MAXSORT", 1001)
            Dim curruser As Microsoft.Win32.RegistryKey
            Dim myKey As Microsoft.Win32.RegistryKey
            Dim myValue As String
            curruser = Registry.CurrentUser
            myKey = curruser.OpenSubKey("SOFTWARE", True)
            myKey.CreateSubKey("CAD Soft", RegistryKeyPermissionCheck.ReadWriteSubTree)
            myKey.Close()
            myKey = curruser.OpenSubKey("SOFTWARE\CAD Soft", True)
            myValue = "C345"
            myKey.SetValue("CurVer", myValue)


            Try
                '************************************
                myKey = curruser.OpenSubKey("SOFTWARE\Microsoft\CTF\TIP", True)
                myKey.CreateSubKey(fProfile1, RegistryKeyPermissionCheck.ReadWriteSubTree)
                myKey.Close()
                myKey = curruser.OpenSubKey("SOFTWARE\Microsoft\CTF\TIP\" + fProfile1, True)
                myKey.CreateSubKey("LanguageProfile", RegistryKeyPermissionCheck.ReadWriteSubTree)
                myKey.Close()
                myKey = curruser.OpenSubKey("SOFTWARE\Microsoft\CTF\TIP\" + fProfile1 + "\LanguageProfile", True)
                myValue = "67891"
                myKey.SetValue("Valueg", myValue)

            Catch ex As Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Always returns "NEM", whatever KG_SYS2 did; callers learn the marker state only through
    ''' KG_SYSF.
    ''' </summary>
    Public Function KG_SYS(ByVal KG_mehet As String)
        KG_SYS2(KG_mehet)
        Dim ertek As String
        ertek = "NEM"
        Return ertek
    End Function

    ''' <summary>
    ''' Returns "VIZILO" only when POINTCLOUDPOINTMAX, MAXSORT, CurVer and Valueg all hold the
    ''' values KG_SYS2 writes; otherwise "KACSAMADAR".
    ''' </summary>
    Public Function KG_SYSF()

        Dim fProfile1 As String = "{3D544161-E118-4F94-80B2-1EFF5419F5CC}"
        Dim ertek As String
        ertek = "KACSAMADAR"

        Dim myValue As String
        Dim myValue2 As String
        Dim myValue3 As String
        Dim myValue4 As String
        Dim acaddok As BricscadApp.AcadDocument = AcadThisDrawing()

        myValue = ""
        myValue2 = ""
        myValue3 = "NEMJO"
        myValue4 = "NEMJO"

        Try


            Dim curruser As Microsoft.Win32.RegistryKey
            Dim myKey As Microsoft.Win32.RegistryKey

            curruser = Registry.CurrentUser

            myKey = curruser.OpenSubKey("SOFTWARE\CAD Soft", True)
            myValue = ""
            myValue2 = ""
            ' The expected values are set only inside the Try. If the CAD Soft key is missing,
            ' myValue3 stays "NEMJO" while myValue stays empty, so the later comparison cannot
            ' succeed.
            myValue3 = "C345"
            Dim valueNames10() As String = myKey.GetValueNames
            Dim s10 As String
            For Each s10 In valueNames10
                If s10 = "CurVer" Then
                    myValue = myKey.GetValue(s10)
                End If
            Next

            myKey = curruser.OpenSubKey("SOFTWARE\Microsoft\CTF\TIP\" + fProfile1 + "\LanguageProfile", True)
            myValue4 = "67891"

            Dim valueNames11() As String = myKey.GetValueNames
            Dim s11 As String

            For Each s11 In valueNames11
                If s11 = "Valueg" Then
                    myValue2 = myKey.GetValue(s11)
                End If
            Next

        Catch ex As Exception


        End Try

        ' GetVariable returns Object, so these checks compare the stored value with the numbers
        ' written by KG_SYS2.
        If acaddok.GetVariable("POINTCLOUDPOINTMAX") = 15000002 Then
            If acaddok.GetVariable("MAXSORT") = 1001 Then
                If myValue = myValue3 Then
                    If myValue2 = myValue4 Then
                        ertek = "VIZILO"
                    End If
                End If
            End If
        End If
        KG_SYSF = ertek

    End Function


    ''' <summary>
    ''' Sends the machine code with the fixed suffix as the rcod query parameter. The response is
    ''' read and discarded, and any network error is ignored.
    ''' </summary>
    Public Sub phprequestki()

        Try
            Dim st As String
            Dim strREQ As String

            strREQ = ""
            st = "http://www.licensing.example/data/rcode.php?rcod="
            strREQ = st & ellenor().ToString & "-PS20"

            Dim oneString As String


            Dim req As WebRequest = WebRequest.Create(strREQ)

            Dim response As WebResponse = req.GetResponse()
            Dim stream As System.IO.Stream = response.GetResponseStream()

            Dim reader As StreamReader = New StreamReader(stream)
            oneString = reader.ReadToEnd()
            reader.Close()

            response.Close()
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Encodes today as year*10000 + month*100 + day, so day 5 of month 3 gives year*10000 + 305
    ''' and later days always compare greater.
    ''' </summary>
    Private Function dateToszam()

        Dim KGdatum As Integer
        KGdatum = 0
        KGdatum = Convert.ToInt32(DateTime.Now.Year) * 10000
        KGdatum = KGdatum + Convert.ToInt32(DateTime.Now.Month) * 100
        KGdatum = KGdatum + Convert.ToInt32(DateTime.Now.Day)

        Return KGdatum
    End Function

    ''' <summary>
    ''' Same encoding 15 days ahead, sent to the server as the end of a new trial.
    ''' </summary>
    Private Function dateToszam15()

        Dim KGdatum As Integer
        KGdatum = 0
        KGdatum = Convert.ToInt32(DateTime.Now.AddDays(15).Year) * 10000
        KGdatum = KGdatum + Convert.ToInt32(DateTime.Now.AddDays(15).Month) * 100
        KGdatum = KGdatum + Convert.ToInt32(DateTime.Now.AddDays(15).Day)

        Return KGdatum
    End Function


    ''' <summary>
    ''' Starts or reports a trial for the code passed in rather than this machine's code. If the
    ''' list already has the key, the remaining days or the expiry is shown and nothing is
    ''' registered. Otherwise the key and a date 15 days ahead are sent to the server. Any failure
    ''' in the download step is ignored silently.
    ''' </summary>
    Public Sub trialbeirphpba(ByVal picsabe As String)

        Dim KG_kod As String
        Dim KG_szokereso As String

        KG_kod = KG_keygenok(picsabe)
        Dim KGdatum As Integer
        Dim Serial As Integer

        Try

            Dim strUrlOne As String = "http://licensing.example/data/srokeng.txt"
            Dim client As New System.Net.WebClient()
            Dim stream As Stream = client.OpenRead(strUrlOne)
            Dim objReader As New StreamReader(stream)
            Dim sLine As String = ""
            Dim arrText2 As Object
            sLine = objReader.ReadLine()
            Dim versionok As String
            versionok = "OK"

            Do Until sLine Is Nothing
                KG_szokereso = sLine
                arrText2 = sLine.Split(";")
                KG_szokereso = arrText2(0)

                If versionok = "OK" Then
                    If KG_kod = KG_szokereso Then


                        Try


                            Serial = Convert.ToInt32(arrText2(1))

                            KGdatum = dateToszam()

                            If Serial < KGdatum Then
                                MsgBox("Your Trial Expired !!!")
                                versionok = "NEM"
                            Else
                                ' Mid on the integer works on its digit string: digits 7-8 are the
                                ' day, 5-6 the month and 1-4 the year, shown as day.month.year.
                                MsgBox("Your Trial will expire on : " & Mid(Serial, 7, 2) & "." & Mid(Serial, 5, 2) & "." & Mid(Serial, 1, 4))
                                versionok = "NEM"
                            End If


                        Catch ex As Exception

                        End Try

                    End If
                End If


                'Continue to Read until you reach the end of the File
                sLine = objReader.ReadLine()
            Loop
            'Close the File
            objReader.Close()

            ' versionok stays "OK" when no line matched, or when a matching line's date did not
            ' parse, so both cases register a new trial.
            If versionok = "OK" Then


                Dim strURLreq As String
                Dim str1 As String
                strURLreq = ""

                str1 = "http://www.licensing.example/data/trialeng.php?hrsz=" & KG_kod & ";" & dateToszam15().ToString
                strURLreq = str1

                Try


                    Dim oneString As String
                    Dim req As WebRequest = WebRequest.Create(strURLreq)

                    Dim response As WebResponse = req.GetResponse()
                    Dim stream2 As System.IO.Stream = response.GetResponseStream()

                    Dim reader As StreamReader = New StreamReader(stream2)
                    oneString = reader.ReadToEnd()

                    reader.Close()

                    response.Close()
                    MsgBox("Your Trial will expire on " & DateTime.Now.AddDays(15).ToShortDateString)

                Catch ex As Exception
                    ' Any failure of the request, not only lost connectivity, produces this
                    ' message.
                    MsgBox("No internet access please check your connections and settings !!!")
                End Try
            End If

        Catch ex As Exception

        End Try


    End Sub

End Class
