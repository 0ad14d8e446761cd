''' <summary>
''' Drives the main form, the default instance that My.Application starts, through its menu with
''' the stand-in for PBOPC.dll beneath it. Each test writes its own item file.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    Private ReadOnly items As String = Path.GetTempFileName()

    Private Shared ReadOnly Closing As String() = {"OPC Gruppe trennen", "Ok. Result=0", "OPC Verbindung trennen", "Ok. Result=0"}

    Private Shared ReadOnly Test2Closing As String() = {"OPC Gruppe trennen", "Ok. Result=0", "OPC Shutdown trennen", "Ok. Result=0",
                                                        "OPC Verbindung trennen", "Ok. Result=0", "Ende."}

    ''' <summary>
    ''' Writes the item file (none for Nothing), lets click drive the main form and gives the log
    ''' of the default instance, a new one should the form have been closed.
    ''' </summary>
    Private Function Run(lines As String, click As Action(Of OPC_Test.Form1)) As String()
        If lines Is Nothing Then File.Delete(items) Else File.WriteAllText(items, lines)
        Environment.SetEnvironmentVariable("PBOPC_ITEMS", items)
        Dim form = OPC_Test.My.MyProject.Forms.Form1
        click(form)
        Dim log = OPC_Test.My.MyProject.Forms.Form1.ListBox.Items.Cast(Of String)().ToArray()
        OPC_Test.My.MyProject.Forms.Form1 = Nothing
        Return log
    End Function

    ''' <summary>
    ''' Starts Test 2 with a timer on this thread that acts once the cyclic read has begun, and
    ''' clicks Stop two seconds later should the loop still run.
    ''' </summary>
    Private Function RunTest2(whileReading As Action(Of OPC_Test.Form1)) As String()
        Return Run("labor.mb4=5",
            Sub(form)
                Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
                Dim ticks As Integer
                AddHandler timer.Tick, Sub()
                                           ticks += 1
                                           If ticks = 1 Then whileReading(form)
                                           If ticks = 20 Then form.Test2StopToolStripMenuItem.PerformClick()
                                       End Sub
                timer.Start()
                form.Test2StartToolStripMenuItem.PerformClick()
                timer.Dispose()
            End Sub)
    End Function

    <Fact>
    Public Sub BeendenClosesTheMainForm()
        Dim form = OPC_Test.My.MyProject.Forms.Form1
        form.Show()
        form.BeendenToolStripMenuItem.PerformClick()
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub Test1ReadsTheItemAndReleasesGroupAndServer()
        Dim log = Run("labor.mw160=100" & vbLf & "labor.mb4=17" & vbLf, Sub(form) form.Test1ToolStripMenuItem.PerformClick())
        Assert.Equal({"OPC Verbindung starten...", "Ok. ServerID=1", "Gruppe anlegen...", "Ok. GroupID=2",
                      "Items anlegen...", "Ok. ItemID(0)=3", "Warten auf PLC...", "Lese Item...",
                      "PLC Online: Value=17 - Quality= Good", "Value=17 - Quality= Good"}.Concat(Closing), log)
    End Sub

    <Fact>
    Public Sub Test1ErrorPaths()
        Dim offline = Run("labor.mb4=", Sub(form) form.Test1ToolStripMenuItem.PerformClick())
        Assert.Equal(11, offline.Count(Function(line) line = "Lese Item..."))
        Assert.Equal({"PLC Offline"}.Concat(Closing), offline.Skip(offline.Length - 5))

        Dim missing = Run("labor.mw160=100", Sub(form) form.Test1ToolStripMenuItem.PerformClick())
        Assert.Equal({"Items anlegen...", "Unbekanntes Item"}.Concat(Closing), missing.Skip(4))

        Dim noServer = Run(Nothing, Sub(form) form.Test1ToolStripMenuItem.PerformClick())
        Assert.Equal({"OPC Verbindung starten...", "OPC Server läuft nicht (keine Itemdatei)"}, noServer)
    End Sub

    <Fact>
    Public Sub Test2StopEndsTheCyclicRead()
        Dim log = RunTest2(Sub(form) form.Test2StopToolStripMenuItem.PerformClick())
        Assert.False(OPC_Test.fct.IsShutdown)
        Assert.Equal("Value=5 - Quality= Good", log(log.Length - 8))
        Assert.Equal(Test2Closing, log.Skip(log.Length - 7))
    End Sub

    <Fact>
    Public Sub Test2EndsWhenTheFormCloses()
        Dim log = RunTest2(Sub(form)
                               form.Show()
                               form.BeendenToolStripMenuItem.PerformClick()
                           End Sub)
        Assert.Equal(Test2Closing, log)
    End Sub

    <Fact>
    Public Sub Test2EndsWhenTheServerShutsDown()
        Dim log = RunTest2(Sub(form) File.Delete(items))
        Assert.True(OPC_Test.fct.IsShutdown)
        Assert.Equal({"OPC Server wird beendet. Grund=2", "OPC Server wurde beendet", "OPC Gruppe trennen"}, log.Skip(log.Length - 9).Take(3))
        Assert.Equal("Ende.", log.Last())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(items)
    End Sub
End Class
