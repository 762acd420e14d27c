' Each job of the slave program, driven through SlaveForm the way a user clicks it.
Public Class SlaveFormTests
    ''' <summary>
    ''' Runs once before the first test of this class; the bus port differs from the master tests'
    ''' 47200.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable("ACOAPI_BUS_PORT", "47100")
        ' The program runs from src/bin/Debug, where "../../EDS/SlaveDict-1-OK.EDS" is found.
        Environment.CurrentDirectory = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../src/bin/Debug")
    End Sub

    Private Shared Function Ctl(f As Form, name As String) As Control
        ' Controls.Find searches nested containers; a missing name throws on index 0.
        Return f.Controls.Find(name, True)(0)
    End Function

    Private Shared Function Log(f As Form) As String
        Return String.Join("|", CType(Ctl(f, "m_list"), ListBox).Items.Cast(Of Object))
    End Function

    Private Shared Sub Click(f As Form, name As String)
        CType(Ctl(f, name), Button).PerformClick()
    End Sub

    Private Shared Function Field(f As Form, name As String) As Object
        ' Private instance fields of the form are read to check what Start really used.
        Return GetType(SlaveForm).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
    End Function

    ' Answers the Open dialog with a file name, as a user typing it does.
    Private Shared Sub Choose(f As Form, file As String)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' The first open form other than f is taken to be the Open dialog.
                               For Each d As Form In Application.OpenForms
                                   If d IsNot f Then
                                       t.Stop()
                                       ' The name goes into the dialog's focused control and is
                                       ' confirmed by its accept button.
                                       d.ActiveControl.Text = file
                                       CType(d.AcceptButton, Button).PerformClick()
                                       Return
                                   End If
                               Next
                           End Sub
        t.Start()
        Click(f, "btnOpen")
        ' Click blocks until the dialog closes, so the timer is disposed only after it has
        ' answered.
        t.Dispose()
    End Sub

    Private Shared Function WaitState(f As Form, state As String) As String
        Dim t = Date.Now.AddSeconds(2)
        ' Polls up to 2 s and returns the text actually seen, so a failed assert shows the real
        ' state.
        While Ctl(f, "nodeState").Text <> state AndAlso Date.Now < t
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return Ctl(f, "nodeState").Text
    End Function

    Private Shared Function Started() As SlaveForm
        Dim f As New SlaveForm()
        f.Show()
        Click(f, "btnStart")
        Return f
    End Function

    <Fact> Sub StartCreatesImportsOpensAndStartsNode()
        Using f = Started()
            Assert.Equal("Create node successes!|Import EDS file successes!|Open CAN2 successes!|Start CAN2 successes!", Log(f))
            ' Started on its own, the slave stays in PreOperation.
            Assert.Equal("PreOperation", WaitState(f, "PreOperation"))
            Click(f, "btnStop")
        End Using
    End Sub

    <Fact> Sub StopFreesNodeAndStartWorksAgain()
        Using f = Started()
            Dim h = CUInt(Field(f, "hSlave"))
            Click(f, "btnStop")
            Assert.EndsWith("Stop CAN2 successes!", Log(f))
            ' Stop frees the node, so the old handle no longer has a role.
            Assert.Equal(e_nodeRole.UnknownRole, acoGetNodeRole(h))
            ' After Stop the device and baud rate can be changed again and only Start is enabled.
            Assert.True(Ctl(f, "btnStart").Enabled AndAlso Ctl(f, "cbDevice").Enabled AndAlso Ctl(f, "cbBaudRate").Enabled)
            Assert.False(Ctl(f, "btnStop").Enabled OrElse Ctl(f, "btnTest").Enabled OrElse Ctl(f, "btnEMCY").Enabled)
            Click(f, "btnStart")
            Assert.EndsWith("Start CAN2 successes!", Log(f))
            Click(f, "btnStop")
        End Using
    End Sub

    <Fact> Sub TestDictWritesAndReadsBackNextValue()
        Using f = Started()
            Click(f, "btnTest")
            Click(f, "btnTest")
            ' Each Test click writes the next value and reads it back: 0x1 on the first click, 0x2
            ' on the second.
            Assert.EndsWith("|Value 0x1 write to [2000sub1]|Value 0x1 read from [2000sub1]" &
                            "|Value 0x2 write to [2000sub1]|Value 0x2 read from [2000sub1]", Log(f))
            Click(f, "btnStop")
        End Using
    End Sub

    Private Shared emcy As String
    ''' <summary>
    ''' The delegate is kept in a shared field so it stays reachable while the node holds it as a
    ''' callback. PtrToStringAnsi reads exactly five bytes, the length of "ERROR".
    ''' </summary>
    Private Shared ReadOnly OnEmcy As New TCOnPostEmcyEvent(
        Sub(h, id, code, reg, p, arg) emcy = String.Format("{0} {1:X} {2} {3}", id, code, reg, Runtime.InteropServices.Marshal.PtrToStringAnsi(p, 5)))

    <Fact> Sub ProduceEmcyPutsEmcyFrameOnBus()
        ' A second node on the bus hears the EMCY frame of node 2.
        Dim h = acoCreateNode(Nothing)
        acoOpenCANPort(h, "CAN1", 125)
        ' The second node's EMCY callback fills emcy when a frame arrives.
        acoRegEmcyEvent(h, OnEmcy, IntPtr.Zero)
        Using f = Started()
            Click(f, "btnEMCY")
            Assert.EndsWith("SendEmcy success", Log(f))
            Dim t = Date.Now.AddSeconds(2)
            ' Waits up to 2 s for the callback to set emcy.
            While emcy Is Nothing AndAlso Date.Now < t
                Threading.Thread.Sleep(10)
            End While
            ' Node 2, code 0x4200, error register 8 and the data "ERROR".
            Assert.Equal("2 4200 8 ERROR", emcy)
            Click(f, "btnStop")
        End Using
        acoFreeNode(h)
    End Sub

    <Fact> Sub ChosenDeviceAndBaudRateAreUsedAtStart()
        Using f As New SlaveForm()
            f.Show()
            CType(Ctl(f, "cbDevice"), ComboBox).SelectedIndex = 0
            ' Index 0 of cbDevice is CAN1 and index 6 of cbBaudRate is 500, as the asserts below
            ' check.
            CType(Ctl(f, "cbBaudRate"), ComboBox).SelectedIndex = 6
            Click(f, "btnStart")
            Assert.Equal("CAN1", Field(f, "portName"))
            Assert.Equal(500, Field(f, "baudRate"))
            Assert.EndsWith("Open CAN1 successes!|Start CAN1 successes!", Log(f))
            Click(f, "btnStop")
        End Using
    End Sub

    <Fact> Sub OpenChoosesEdsFileForNextStart()
        Dim other = Path.Combine(Path.GetTempPath(), "acoSlaveOther.EDS")
        ' A copy of the valid EDS under another name shows the chosen file, not the default, is
        ' imported.
        File.Copy("../../EDS/SlaveDict-1-OK.EDS", other, True)
        Using f As New SlaveForm()
            f.Show()
            Choose(f, other)
            Assert.EndsWith("acoSlaveOther.EDS", Ctl(f, "lbEdsFile").Text)
            Click(f, "btnStart")
            Assert.EndsWith("Start CAN2 successes!", Log(f))
            Click(f, "btnStop")
            ' Not an EDS file; then a chosen file that is gone by the next Start.
            Choose(f, Path.GetFullPath("acoSlave.exe"))
            Click(f, "btnStart")
            Assert.Equal("Create node successes!|Import EDS file failed!", Log(f))
            Choose(f, other)
            File.Delete(other)
            Click(f, "btnStart")
            ' A chosen file deleted before Start fails at import in the same way.
            Assert.Equal("Create node successes!|Import EDS file failed!", Log(f))
        End Using
    End Sub
End Class
