''' <summary>
''' Log and shutdown state shared by the menu handlers of Form1.
''' </summary>
Module fct

    ''' <summary>
    ''' Set by MyCallback when the OPC server shuts down; ends Test 2's cyclic read.
    ''' </summary>
    Public IsShutdown As Boolean

    'Neue Zeile ins Protokoll der Hauptform, die neueste bleibt sichtbar
    Public Sub WriteLog(ByVal text As String)
        Form1.ListBox.Items.Add(text)
        Form1.ListBox.TopIndex = Form1.ListBox.Items.Count - 1
    End Sub

    'Callback für das OnShutdown-Event des OPC Servers
    Public Function MyCallback(ByVal Reason As Integer) As Integer
        WriteLog("OPC Server wird beendet. Grund=" & Reason)
        IsShutdown = True
        Return 0
    End Function

End Module
