' Menu-driven tests of an OPC server link, all run on the UI thread and logging each step through
' fct.WriteLog. Each test connects to the server by name, adds a group, adds items under the
' "labor." prefix, then polls one byte item until it reports quality 192 (OPC good quality), a
' read fails, or eleven reads come back without good quality. After that a test reads or writes
' values, and every path after a successful connect ends at its CLOSE label, which releases the
' handles. Waits use Thread.Sleep followed by DoEvents, so menu clicks and form closing are
' handled while a test runs; Test2Stop is the only form field shared between handlers.
Imports OPC_Test.PB

Public Class Form1
    ''' <summary>
    ''' Set by the Stop menu handler and when the form closes, and read by the cyclic loop in
    ''' Test2Start. Either can run only because that loop calls DoEvents on the same UI thread.
    ''' </summary>
    Dim Test2Stop As Boolean

    ''' <summary>
    ''' Me.Close raises FormClosing, so the Exit menu also stops a running cyclic test.
    ''' </summary>
    Private Sub BeendenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeendenToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The close is not cancelled here; setting the flag lets a running Test2Start loop leave
    ''' through its CLOSE cleanup once control returns to it.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Test2Stop = True 'beendet auch die Endlosschleife in Test2Start
    End Sub

    ' Synchrones Lesen eines Items
    Private Sub Test1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Test1ToolStripMenuItem.Click
        Dim val As Byte
        Dim valstr As String
        Dim valtxt As String
        Dim qual As Integer
        Dim errstr As String
        Dim ret As Integer
        Dim test As Object
        ' The array has 11 elements (0 to 10), but only index 0 is used in this test.
        Dim itemid(10) As Integer
        Dim groupid As Integer
        Const servername As String = "INAT TCPIPH1 OPC Server"

        fct.WriteLog("OPC Verbindung starten...")
        ' A return of 0 means the connect failed; no server handle exists yet, so the error text
        ' is looked up with 0 as the server id and the code from OpcGetLastError.
        Dim serverid As Integer = OpcConnect(servername, "")
        If serverid = 0 Then
            errstr = OpcGetErrorString(0, OpcGetLastError())
            fct.WriteLog(errstr)
            Exit Sub
        End If
        fct.WriteLog("Ok. ServerID=" & serverid)
        fct.WriteLog("Gruppe anlegen...")
        groupid = OpcAddGroup(serverid, "Test")
        If groupid = 0 Then
            ' Once a server handle exists, error codes are resolved against serverid instead of 0.
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        fct.WriteLog("Ok. GroupID=" & groupid)
        fct.WriteLog("Items anlegen...")
        Const pref As String = "labor."
        ' The empty second argument is passed as given; the item name is the prefix plus "mb4",
        ' giving "labor.mb4".
        itemid(0) = OpcAddItem(groupid, "", pref & "mb4")
        If itemid(0) = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        fct.WriteLog("Ok. ItemID(0)=" & itemid(0))

        ' Warten bis OPC Server Kontakt zur SPS hat
        fct.WriteLog("Warten auf PLC...")
        ' test is declared As Object, so test + 1 and the comparison with 10 are late-bound on a
        ' boxed Integer.
        test = 0
        qual = 0
        My.Application.DoEvents()
        Do
            fct.WriteLog("Lese Item...")
            ' A read returns 0 on success and fills val and qual through the arguments; any other
            ' return value is treated as the error code and ends the test.
            ret = OpcReadByte(itemid(0), val, qual)
            If ret <> 0 Then 'wenn Fehler beim lesen
                errstr = OpcGetErrorString(serverid, ret)
                fct.WriteLog(errstr)
                GoTo CLOSE
            End If
            ' A successful read with any quality other than 192 falls through to the retry
            ' counter.
            If qual = 192 Then
                Exit Do 'Exit When qual = OPC_QUALITY_GOOD
            End If
            test = test + 1
            ' The counter goes up only on reads that succeed without good quality. Offline is
            ' reported after 11 such reads (test = 11 > 10), with a one-second pause between them.
            If test > 10 Then
                fct.WriteLog("PLC Offline")
                GoTo CLOSE
            End If
            System.Threading.Thread.Sleep(1000)
            My.Application.DoEvents()
        Loop
        ' val still holds the byte from the last read, the one that reported good quality.
        fct.WriteLog("PLC Online: Value=" & val & " - Quality= " & OpcGetQualityText(qual))

        ' Prozesswert einmalig lesen
        valstr = Space(100)
        ' The buffer is pre-filled to 100 characters, and that length is passed with it, so the
        ' call has room to write into it; only a negative return is treated as an error here.
        ret = OpcReadString(itemid(0), valstr, 100, qual)
        If ret < 0 Then
            errstr = OpcGetErrorString(serverid, ret)
            fct.WriteLog(errstr)
        Else
            ' The text is cut before the first Chr(0): if the buffer starts with "12" followed by
            ' Chr(0), InStr returns 3 and Left keeps 2 characters, "12".
            valtxt = Microsoft.VisualBasic.Left(valstr, InStr(valstr, Chr(0)) - 1)
            fct.WriteLog("Value=" & valtxt & " - Quality= " & OpcGetQualityText(qual))
        End If

' Reached both after the read and from every failure after connecting, so the group and server
' handles are released on all those paths.
CLOSE:
        ' Gruppe trennen
        fct.WriteLog("OPC Gruppe trennen")
        ret = OpcRemoveGroup(groupid)
        If ret < 0 Then
            errstr = OpcGetErrorString(serverid, ret)
            fct.WriteLog(errstr)
        Else
            fct.WriteLog("Ok. Result=" & ret)
        End If

        ' OPC Server trennen (und Items und Gruppe ggfs automatisch)
        fct.WriteLog("OPC Verbindung trennen")
        ' Release failures are reported through OpcGetLastError with server id 0, the same way as
        ' a failed connect.
        ret = OpcRelease(serverid)
        If ret < 0 Then
            errstr = OpcGetErrorString(0, OpcGetLastError())
            fct.WriteLog(errstr)
        Else
            fct.WriteLog("Ok. Result=" & ret)
        End If
    End Sub

    ' Callback Demo
    Private Sub Test2StopToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Test2StopToolStripMenuItem.Click
        Test2Stop = True 'dann wird die Endlosschleife in Test2Start beendet
    End Sub

    ''' <summary>
    ''' Unlike Test1, this test registers a shutdown callback and then reads the item in a loop
    ''' until the server reports shutdown or the user stops the test.
    ''' </summary>
    Private Sub Test2StartToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Test2StartToolStripMenuItem.Click
        Dim errstr As String
        Dim ret As Integer
        Dim test As Object
        Dim val As Byte 'Information der Prozeßdaten
        Dim qual As Integer 'Qualiltätsangabe bzw. Verbindungsangabe der Prozeßdaten
        Dim itemid(10) As Integer
        Dim groupid As Integer
        Dim shutid As Integer
        Dim serverid As Integer
        Dim oldcallback As Integer
        Const servername As String = "INAT TCPIPH1 OPC Server"
        ' Cleared on each start so that a Stop from an earlier run, or a previous close request,
        ' does not end this loop at once.
        Test2Stop = False

        fct.WriteLog("OPC Verbindung starten...")
        serverid = OpcConnect(servername, "")
        If serverid = 0 Then
            errstr = OpcGetErrorString(0, OpcGetLastError())
            fct.WriteLog(errstr)
            Exit Sub
        End If
        fct.WriteLog("Ok. ServerID=" & serverid)
        fct.WriteLog("OPC Init Shutdown...")
        ' The shutdown handle belongs to serverid and is needed both for setting the callback and
        ' for the matching OpcReleaseShutdown at CLOSE.
        shutid = OpcInitShutdown(serverid)
        If shutid = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        fct.WriteLog("Ok.")

        fct.WriteLog("OPC Set Callback...")
        ' The return value of OpcSetShutdownCallBack is only logged, not checked; fct.MyCallback
        ' is handed over as a delegate with AddressOf.
        oldcallback = OpcSetShutdownCallBack(shutid, AddressOf fct.MyCallback)
        fct.WriteLog("Ok.  OldCallback=" & oldcallback)

        fct.WriteLog("Gruppe anlegen...")
        groupid = OpcAddGroup(serverid, "Test")
        If groupid = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        fct.WriteLog("Ok. GroupID=" & groupid)
        fct.WriteLog("Items anlegen...")
        Const pref As String = "labor."
        itemid(0) = OpcAddItem(groupid, "", pref & "mb4")
        If itemid(0) = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        fct.WriteLog("Ok. ItemID(0)=" & itemid(0))

        ' Warten bis OPC Server Kontakt zur SPS hat
        fct.WriteLog("Warten auf PLC...")
        test = 0
        qual = 0
        My.Application.DoEvents()
        ' Reset before polling so a flag left from an earlier run cannot end the cyclic loop
        ' before it starts.
        fct.IsShutdown = False
        Do
            fct.WriteLog("Lese Item...")
            ' The wait for the PLC is the same as in Test1: at most eleven non-good reads, with
            ' one-second pauses between them.
            ret = OpcReadByte(itemid(0), val, qual)
            If ret <> 0 Then 'wenn Fehler beim lesen
                errstr = OpcGetErrorString(serverid, ret)
                fct.WriteLog(errstr)
                GoTo CLOSE
            End If
            If qual = 192 Then
                Exit Do 'Exit When qual = OPC_QUALITY_GOOD
            End If
            test = test + 1
            If test > 10 Then
                fct.WriteLog("PLC Offline")
                GoTo CLOSE
            End If
            System.Threading.Thread.Sleep(1000)
            My.Application.DoEvents()
        Loop
        fct.WriteLog("PLC Online: Value=" & val & " - Quality= " & OpcGetQualityText(qual))

        ' Prozesswert zyklisch lesen
        Do Until fct.IsShutdown = True Or Test2Stop = True
            ' The loop has no pause, so it reads again as soon as the previous read and log call
            ' return; it ends when fct.IsShutdown or Test2Stop is True at the top of a pass.
            ret = OpcReadByte(itemid(0), val, qual)
            If ret < 0 Then
                errstr = OpcGetErrorString(serverid, ret)
                fct.WriteLog(errstr)
            Else
                fct.WriteLog("Value=" & val & " - Quality= " & OpcGetQualityText(qual))
            End If
            ' Without this call the Stop menu and FormClosing handlers could not run, and
            ' Test2Stop would never change while the loop runs.
            My.Application.DoEvents()
        Loop

' Reached on normal loop exit and from each failure after connecting.
CLOSE:
        ' Gruppe trennen
        fct.WriteLog("OPC Gruppe trennen")
        ret = OpcRemoveGroup(groupid)
        If ret < 0 Then
            errstr = OpcGetErrorString(serverid, ret)
            fct.WriteLog(errstr)
        Else
            fct.WriteLog("Ok. Result=" & ret)
        End If

        ' Trennung anmelden
        fct.WriteLog("OPC Shutdown trennen")
        ' The shutdown registration is released before the server, since shutid was obtained from
        ' serverid.
        ret = OpcReleaseShutdown(shutid)
        If ret < 0 Then
            errstr = OpcGetErrorString(serverid, ret)
            fct.WriteLog(errstr)
        Else
            fct.WriteLog("Ok. Result=" & ret)
        End If

        ' OPC Server trennen (und Items und Gruppe ggfs automatisch)
        fct.WriteLog("OPC Verbindung trennen")
        ret = OpcRelease(serverid)
        If ret < 0 Then
            errstr = OpcGetErrorString(0, OpcGetLastError())
            fct.WriteLog(errstr)
        Else
            fct.WriteLog("Ok. Result=" & ret)
        End If

        fct.WriteLog("Ende.")
    End Sub

    ''' <summary>
    ''' Reads five items of different kinds in a single array call, after using a separate byte item
    ''' only to check that the PLC is reachable.
    ''' </summary>
    Private Sub Test3ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Test3ToolStripMenuItem.Click
        Dim errstr As String
        Dim ret As Integer
        Dim test As Object
        Dim val As Byte 'Information der Prozeßdaten
        Dim qual As Integer 'Qualiltätsangabe bzw. Verbindungsangabe der Prozeßdaten
        Dim itemid(10) As Integer
        Dim checkitem As Integer
        Dim groupid As Integer

        ' Erzeugen von leeren Arrays: Lesen von 5 Variableninhalten zugleich in zwei Array werden eingetragen
        Dim rVal(10) As Object 'Werte der Prozeßdaten
        Dim rQuality(10) As Integer 'Qualiltätsangabe bzw. Verbindungsangabe der Prozeßdaten
        Dim rResult(10) As Integer 'ErrorNumber vom Message String der ActiveX/OPC-Objects
        Const servername As String = "INAT TCPIPH1 OPC Server"

        fct.WriteLog("OPC Verbindung starten...")
        Dim serverid As Integer = OpcConnect(servername, "")
        If serverid = 0 Then
            errstr = OpcGetErrorString(0, OpcGetLastError())
            fct.WriteLog(errstr)
            Exit Sub
        End If
        fct.WriteLog("Ok.")
        fct.WriteLog("Gruppe anlegen...")
        groupid = OpcAddGroup(serverid, "Test")
        If groupid = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        fct.WriteLog("Ok." & groupid)
        fct.WriteLog("Items anlegen...")
        Const pref As String = "labor."
        ' checkitem is kept out of itemid, so the online check uses "labor.mb4" while the array
        ' call covers only the five items that follow.
        checkitem = OpcAddItem(groupid, "", pref & "mb4")
        If checkitem = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        ' The item order set here fixes the order of the results: rVal(i) and rQuality(i) belong
        ' to itemid(i).
        itemid(0) = OpcAddItem(groupid, "", pref & "mw160")
        If itemid(0) = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        itemid(1) = OpcAddItem(groupid, "", pref & "mdint162")
        If itemid(1) = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        itemid(2) = OpcAddItem(groupid, "", pref & "mreal166")
        If itemid(2) = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        itemid(3) = OpcAddItem(groupid, "", pref & "mstring170.20")
        If itemid(3) = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        itemid(4) = OpcAddItem(groupid, "", pref & "mw190dt")
        If itemid(4) = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        fct.WriteLog("Ok.")

        ' Warten bis OPC Server Kontakt zur SPS hat
        fct.WriteLog("Warten auf PLC...")
        test = 0
        qual = 0
        My.Application.DoEvents()
        Do
            fct.WriteLog("Lese Item...")
            ' Only the separate check item is polled here; the five array items are not read until
            ' the PLC reports good quality.
            ret = OpcReadByte(checkitem, val, qual)
            If ret <> 0 Then 'wenn Fehler beim lesen
                errstr = OpcGetErrorString(serverid, ret)
                fct.WriteLog(errstr)
                GoTo CLOSE
            End If
            If qual = 192 Then
                Exit Do 'Exit When qual = OPC_QUALITY_GOOD
            End If
            test = test + 1
            If test > 10 Then
                fct.WriteLog("PLC Offline")
                GoTo CLOSE
            End If
            System.Threading.Thread.Sleep(1000)
            My.Application.DoEvents()
        Loop
        fct.WriteLog("PLC Online: Value=" & val & " - Quality= " & OpcGetQualityText(qual))

        ' Lesen von 5 Variableninhalten zugleich in einer Anfrage
        ret = OpcReadItemArray(5, itemid, rVal, rQuality, rResult)
        ' A negative return fails the whole call; otherwise values and qualities are logged for
        ' indexes 0 to 4, matching the count of 5 passed in.
        If ret < 0 Then
            errstr = OpcGetErrorString(serverid, ret)
            fct.WriteLog(errstr)
        Else
            ' The loop variable is the Object test reused from the wait loop, and it indexes the
            ' result arrays.
            For test = 0 To 4
                fct.WriteLog("Value=" & rVal(test) & " - Quality= " & OpcGetQualityText(rQuality(test)))
            Next test
        End If

CLOSE:
        ' OPC Server trennen (und Items und Gruppe ggfs automatisch)
        fct.WriteLog("OPC Verbindung trennen")
        ret = OpcRelease(serverid)
        If ret < 0 Then
            errstr = OpcGetErrorString(0, OpcGetLastError())
            fct.WriteLog(errstr)
        Else
            fct.WriteLog("Ok. Result=" & ret)
        End If
    End Sub

    ''' <summary>
    ''' Writes five values to the same five items used in Test3 in one array call, again after
    ''' waiting for good quality on the separate check item.
    ''' </summary>
    Private Sub Test4ObjectToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Test4ObjectToolStripMenuItem.Click
        Dim errstr As String
        Dim ret As Integer
        Dim test As Object
        Dim val As Byte 'Information der Prozeßdaten
        Dim qual As Integer 'Qualiltätsangabe bzw. Verbindungsangabe der Prozeßdaten
        Dim itemid(10) As Integer
        Dim checkitem As Integer
        Dim groupid As Integer

        ' Erzeugen von leeren Arrays: Schreiben von 5 Variableninhalten zugleich aus einem Array
        Dim wVal(10) As Object 'Werte der Prozeßdaten
        Dim wResult(10) As Integer 'ErrorNumber vom Message String der ActiveX/OPC-Objects
        Const servername As String = "INAT TCPIPH1 OPC Server"

        fct.WriteLog("OPC Verbindung starten...")
        Dim serverid As Integer = OpcConnect(servername, "")
        If serverid = 0 Then
            errstr = OpcGetErrorString(0, OpcGetLastError())
            fct.WriteLog(errstr)
            Exit Sub
        End If
        fct.WriteLog("Ok.")
        fct.WriteLog("Gruppe anlegen...")
        groupid = OpcAddGroup(serverid, "Test")
        If groupid = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        fct.WriteLog("Ok." & groupid)
        fct.WriteLog("Items anlegen...")
        Const pref As String = "labor."
        ' As in Test3, checkitem serves only the online check and is not part of the write.
        checkitem = OpcAddItem(groupid, "", pref & "mb4")
        If checkitem = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        itemid(0) = OpcAddItem(groupid, "", pref & "mw160")
        If itemid(0) = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        itemid(1) = OpcAddItem(groupid, "", pref & "mdint162")
        If itemid(1) = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        itemid(2) = OpcAddItem(groupid, "", pref & "mreal166")
        If itemid(2) = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        itemid(3) = OpcAddItem(groupid, "", pref & "mstring170.20")
        If itemid(3) = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        itemid(4) = OpcAddItem(groupid, "", pref & "mw190dt")
        If itemid(4) = 0 Then
            errstr = OpcGetErrorString(serverid, OpcGetLastError())
            fct.WriteLog(errstr)
            GoTo CLOSE
        End If
        fct.WriteLog("Ok.")

        ' Warten bis OPC Server Kontakt zur SPS hat
        fct.WriteLog("Warten auf PLC...")
        test = 0
        qual = 0
        My.Application.DoEvents()
        Do
            fct.WriteLog("Lese Item...")
            ret = OpcReadByte(checkitem, val, qual)
            If ret <> 0 Then 'wenn Fehler beim lesen
                errstr = OpcGetErrorString(serverid, ret)
                fct.WriteLog(errstr)
                GoTo CLOSE
            End If
            If qual = 192 Then
                Exit Do 'Exit When qual = OPC_QUALITY_GOOD
            End If
            test = test + 1
            If test > 10 Then
                fct.WriteLog("PLC Offline")
                GoTo CLOSE
            End If
            System.Threading.Thread.Sleep(1000)
            My.Application.DoEvents()
        Loop
        fct.WriteLog("PLC Online: Value=" & val & " - Quality= " & OpcGetQualityText(qual))

        ' wVal(i) goes to itemid(i); the values are stored as Object and handed to the write call
        ' as they are, with no conversion done here.
        wVal(0) = 100
        wVal(1) = 200
        ' The value is a string written with a comma before the decimals, not a number.
        wVal(2) = "20,99"
        wVal(3) = "Hallo Welt"
        ' Now supplies the current local date and time as a Date.
        wVal(4) = Now

        ' The count 5 limits the call to indexes 0 to 4 of itemid and wVal, although both arrays
        ' have 11 elements.
        ret = OpcWriteItemArray(5, itemid, wVal, wResult)
        If ret < 0 Then
            errstr = OpcGetErrorString(serverid, ret)
            fct.WriteLog(errstr)
        Else
            For test = 0 To 4
                ' The per-item codes in wResult are passed through OpcGetErrorString with serverid
                ' for each of the five values, after a non-negative overall return.
                fct.WriteLog("Value(" & test & ") = " & wVal(test) & " - ErrorsResult = " & OpcGetErrorString(serverid, wResult(test)))
            Next test
        End If

' Reached after the write and from each failure after connecting; only the server handle is
' released here.
CLOSE:
        ' OPC Server trennen (und Items und Gruppe ggfs automatisch)
        fct.WriteLog("OPC Verbindung trennen")
        ret = OpcRelease(serverid)
        If ret < 0 Then
            errstr = OpcGetErrorString(0, OpcGetLastError())
            fct.WriteLog(errstr)
        Else
            fct.WriteLog("Ok. Result=" & ret)
        End If
    End Sub

End Class
