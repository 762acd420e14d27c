Imports System.IO
Imports System.Reflection
Imports acoMaster

''' <summary>
''' One test a job of the master program: MasterFrom is built and shown as the program does, its
''' buttons clicked and its log, labels and tree read. The slave is a node of the same process on the
''' stand-in bus (port range 47200), made from the slave program's EDS through the acoapi calls.
''' </summary>
Public Class MasterFromTests
    Implements IDisposable

    ''' <summary>
    ''' Instance members of any visibility are reached with these flags, so C and the field reads
    ''' below can get the form's private controls and fields.
    ''' </summary>
    Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    ''' <summary>
    ''' Folder of the test assembly; the working folder and the slave EDS path are built relative to
    ''' it.
    ''' </summary>
    Shared ReadOnly Here As String = Path.GetDirectoryName(GetType(MasterFromTests).Assembly.Location)
    Dim f As MasterFrom
    ''' <summary>
    ''' Handle of the slave node made by Running, where zero means none exists. Dispose frees it
    ''' only when non-zero, so tests that free it themselves set it back to 0 to keep it from being
    ''' freed twice.
    ''' </summary>
    Dim hSlave As UInteger

    Public Sub New()
        ' The bus port is set before the form or any node of this test is created.
        Environment.SetEnvironmentVariable("ACOAPI_BUS_PORT", "47200")
        ' The program loads ../../EDS/MasterDict-1-OK.EDS from where it runs, src/bin/Debug.
        Environment.CurrentDirectory = Path.GetFullPath(Path.Combine(Here, "../../../src/bin/Debug"))
        ' A fresh form per test keeps the tree, the log and the node handles from leaking between
        ' tests.
        f = New MasterFrom()
        ' The form is shown because PerformClick does nothing on a button that cannot be selected,
        ' and a control on a hidden form is not visible.
        f.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If hSlave <> 0 Then acoFreeNode(hSlave)
        If Not f.IsDisposed Then f.Close()
        ' With a condition that is never true, Wait is a 600 ms pause that keeps pumping messages.
        Wait(Function() False, 600) ' the polling thread ends its round
    End Sub

    Function C(ByVal name As String) As Object
        ' A misspelt name makes GetProperty return Nothing, so the test fails with a null
        ' reference rather than a clear message.
        Return GetType(MasterFrom).GetProperty(name, Flags).GetValue(f, Nothing)
    End Function

    Function Tree() As TreeView
        Return C("treeViewNetwork")
    End Function

    Function Log() As String
        ' Joining with "|" lets a test compare the whole log as one string, e.g. "Create node
        ' successes!|Import EDS file failed!".
        Return String.Join("|", CType(C("m_list"), ListBox).Items.Cast(Of String)())
    End Function

    ''' <summary>Clicks a button as a user does: its tab page is brought to front first.</summary>
    Sub Click(ByVal name As String)
        Dim b As Button = C(name)
        Dim p = b.Parent
        ' Walks up from the button to the nearest TabPage. A button on an unselected page is not
        ' visible, so PerformClick would ignore it.
        While p IsNot Nothing AndAlso Not TypeOf p Is TabPage
            p = p.Parent
        End While
        If p IsNot Nothing Then CType(p.Parent, TabControl).SelectedTab = p
        b.PerformClick()
    End Sub

    ''' <summary>
    ''' Polls cond about every 20 ms while pumping messages, so the form's timers and marshalled
    ''' updates still run on this thread. Subtracting TickCount values stays correct across its
    ''' wrap-around. After the timeout, cond is checked once more so a condition met at the last
    ''' moment still counts.
    ''' </summary>
    Function Wait(ByVal cond As Func(Of Boolean), Optional ByVal ms As Integer = 4000) As Boolean
        Dim t0 = Environment.TickCount
        While Environment.TickCount - t0 < ms
            Application.DoEvents()
            If cond() Then Return True
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    ''' <summary>Answers the next modal dialog from a timer inside its message loop, as a user would.</summary>
    Sub OnDialog(ByVal answer As Action(Of Form))
        ' A form timer ticks on the UI thread, and its ticks still fire inside the modal dialog's
        ' own message loop while ShowDialog keeps the click from returning.
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               Dim d = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Modal)
                               ' Until a modal form opens, the tick just returns and the timer
                               ' tries again 300 ms later.
                               If d Is Nothing Then Return
                               ' The timer is stopped before answering, so each OnDialog call
                               ' answers exactly one dialog.
                               t.Stop()
                               answer(d)
                           End Sub
        t.Start()
    End Sub

    ''' <summary>
    ''' The ID is text so that values the dialog must refuse, such as "x", can be typed.
    ''' </summary>
    Sub AddSlave(Optional ByVal id As String = "2")
        OnDialog(Sub(d)
                     CType(d, SlaveFrom).txtNodeId.Text = id
                     ' Setting DialogResult on a modal form closes it and makes ShowDialog return
                     ' that result.
                     d.DialogResult = DialogResult.OK
                 End Sub)
        Click("btnAddSlave")
    End Sub

    Function SlaveState() As e_acoNodeState
        Return acoGetNodeState(hSlave)
    End Function

    ''' <summary>Slave 2 (or id) added, master started, the slave node booted and started by the master.</summary>
    Sub Running(Optional ByVal id As Byte = 2)
        AddSlave(id)
        Click("btnStart")
        ' The slave is created only after the master has started.
        hSlave = acoCreateNode("")
        ' A return of 0 is success; the EDS node ID is given the same id as the slave added in the
        ' tree.
        Assert.Equal(0UI, acoNodeImportEDS(hSlave, Path.Combine(Here, "../../../../003_acoSlave/src/EDS/SlaveDict-1-OK.EDS"), id))
        acoOpenCANPort(hSlave, "CAN2", 125)
        acoStartNode(hSlave)
        ' Waits up to 4 s for the slave to reach Operational.
        Assert.True(Wait(Function() SlaveState() = e_acoNodeState.ns_Operational))
    End Sub

    Sub SetSlave(ByVal v As Byte)
        ' Only the first of the 8 bytes is written, and the entry is set as one UINT8 at 0x2000
        ' sub 1.
        Dim p = Runtime.InteropServices.Marshal.AllocHGlobal(8)
        Runtime.InteropServices.Marshal.WriteByte(p, v)
        Assert.Equal(0UI, acoSetODentry(hSlave, &H2000, 1, ACODT_UINT8, 1, p))
    End Sub

    Function Read(ByVal index As String) As String
        C("txtIndex").Text = index
        Click("btnReadValue")
        ' For a synchronous read the value is already in txtValue here; async reads fill it later,
        ' so those callers use Wait instead.
        Return C("txtValue").Text
    End Function

    Sub Pick(ByVal slave As Boolean)
        ' Root node is the master and its first child the first slave; reads, writes and Remove
        ' act on the selected node.
        Tree.SelectedNode = If(slave, Tree.Nodes(0).Nodes(0), Tree.Nodes(0))
    End Sub

    <Fact> Sub StartCreatesNetworkAndStartsTheBootedSlave()
        AddSlave("200")
        Click("btnStart")
        ' The dialog accepts ID 200, but adding it to the network at Start fails.
        Assert.EndsWith("Add slave failed!", Log())
        Pick(True)
        ' Removing the failed slave lets Running add node 2.
        Click("btnRemoveSlave")
        Running()
        ' The exact match shows the earlier "Add slave failed!" is no longer in the log after the
        ' second Start.
        Assert.Equal("Create node successes!|Import EDS file successes!|Create network successes!", Log())
        Assert.Equal("Operational", C("masterState").Text)
        Assert.Equal(0, Tree.Nodes(0).ImageIndex)
    End Sub

    <Fact> Sub AddSlaveFillsTheTree_RemoveTakesOnlyASlave()
        ' A cancelled dialog adds nothing to the tree.
        OnDialog(Sub(d) d.DialogResult = DialogResult.Cancel)
        Click("btnAddSlave")
        Assert.Equal(0, Tree.Nodes(0).Nodes.Count)
        AddSlave("x")
        Assert.Equal(0, Tree.Nodes(0).Nodes.Count)
        AddSlave()
        Assert.Equal("2", Tree.Nodes(0).Nodes(0).Name)
        Pick(False)
        ' With the master selected, Remove leaves the slave in place.
        Click("btnRemoveSlave")
        Assert.Equal(1, Tree.Nodes(0).Nodes.Count)
        Pick(True)
        Click("btnRemoveSlave")
        Assert.Equal(0, Tree.Nodes(0).Nodes.Count)
    End Sub

    <Fact> Sub SlaveIconFollowsItsState_MenuSetsIt()
        Running(3)
        Dim n = Tree.Nodes(0).Nodes(0)
        ' Icon indexes checked here: 0 Operational, 1 pre-operational, 2 stopped, and 3 once the
        ' slave node is freed.
        Assert.True(Wait(Function() n.ImageIndex = 0))
        ' Menu order differs from icon order: item 0 pre-operational, 1 operational, 2 stop.
        n.ContextMenu.MenuItems(0).PerformClick() ' PreOperation
        Assert.True(Wait(Function() SlaveState() = e_acoNodeState.ns_Pre_operational AndAlso n.ImageIndex = 1))
        n.ContextMenu.MenuItems(2).PerformClick() ' Stop
        Assert.True(Wait(Function() SlaveState() = e_acoNodeState.ns_Stopped AndAlso n.ImageIndex = 2))
        n.ContextMenu.MenuItems(1).PerformClick() ' Operation
        Assert.True(Wait(Function() SlaveState() = e_acoNodeState.ns_Operational AndAlso n.ImageIndex = 0))
        acoFreeNode(hSlave)
        hSlave = 0
        Assert.True(Wait(Function() n.ImageIndex = 3))
    End Sub

    <Fact> Sub ReadLocalBySdoAndAsync_MissingEntryFails()
        Running()
        Pick(False)
        ' Master's own entry 0x2001 starts at 0, shown in hex as "0x0".
        Assert.Equal("0x0", Read("2001"))
        SetSlave(7)
        Pick(True)
        Assert.Equal("0x7", Read("2000"))
        C("ckIsAsyncRead").Checked = True
        SetSlave(9)
        Read("2000")
        ' The asynchronous result is shown in decimal, "9", not "0x9".
        Assert.True(Wait(Function() C("txtValue").Text = "9"))
        SetSlave(&HFB)
        CType(C("cbDataType"), ComboBox).SelectedIndex = 0 ' sbyte
        Read("2000")
        ' 0xFB read as a signed byte is 251 - 256 = -5.
        Assert.True(Wait(Function() C("txtValue").Text = "-5"))
        C("ckIsAsyncRead").Checked = False
        ' A synchronous read of the same signed byte shows its 64-bit sign extension in hex.
        Assert.Equal("0xfffffffffffffffb", Read("2000"))
        CType(C("cbDataType"), ComboBox).SelectedIndex = 8 ' single
        ' The expected text comes from the same bits turned into a Single and formatted by the
        ' same ToString, so the number format matches.
        Assert.Equal(BitConverter.ToSingle(BitConverter.GetBytes(&H20000108), 0).ToString(), Read("1A00"))
        Read("3000")
        ' 0x3000 has no entry; the failure reaches the log only later, hence the Wait.
        Assert.True(Wait(Function() Log().EndsWith("Read OD entry failed!")))
    End Sub

    <Fact> Sub WriteToSlaveAndMasterIsReadBack()
        Click("btnWriteValue") ' no node selected yet
        ' With no node selected the write fails, and it is the only log entry.
        Assert.Equal("Write OD entry failed!", Log())
        Running()
        Pick(True)
        C("txtWriteIndex").Text = "2000"
        C("txtWriteValue").Text = "5"
        Click("btnWriteValue")
        Dim p = Runtime.InteropServices.Marshal.AllocHGlobal(8)
        Dim dt As Byte, len As UInteger
        ' The slave's dictionary is read directly, not through the form.
        acoGetODentry(hSlave, &H2000, 1, dt, len, p)
        Assert.Equal(5, Runtime.InteropServices.Marshal.ReadByte(p))
        Assert.Equal("0x5", Read("2000"))
        Pick(False)
        C("txtWriteIndex").Text = "2001"
        C("txtWriteValue").Text = "3"
        Click("btnWriteValue")
        Assert.Equal("0x3", Read("2001"))
        C("txtWriteValue").Text = "x"
        Click("btnWriteValue")
        Assert.EndsWith("Write OD entry failed!", Log())
        ' EndsWith cannot tell a new failure from an old one, so failures are counted.
        Dim failed = Function() Log().Split("|"c).Count(Function(x) x = "Write OD entry failed!")
        Pick(True)
        C("txtWriteIndex").Text = "1800" ' a uint32, the type left at byte
        C("txtWriteValue").Text = "6"
        Click("btnWriteValue")
        ' A byte-typed write to a uint32 entry fails at once, making the second failure.
        Assert.Equal(2, failed())
        C("txtWriteIndex").Text = "2000"
        C("ckIsAsyncWrite").Checked = True
        acoFreeNode(hSlave)
        hSlave = 0
        Click("btnWriteValue")
        ' After the slave is freed, the asynchronous write returns without a new failure entry.
        Assert.Equal(2, failed()) ' the silent slave's abort comes later, to the write callback
        Assert.True(Wait(Function() failed() = 3))
    End Sub

    <Fact> Sub SendPutsARawFrameOnTheBus_BadInputIsRefused()
        Running()
        CType(C("cmlength"), ComboBox).SelectedIndex = 2
        ' In CANopen an NMT frame's first byte is the command (0x80 enter pre-operational, 0x01
        ' start) and its second the node ID, here 2.
        C("txtdata0").Text = "80"
        C("txtdata1").Text = "02"
        Click("btnSend")
        Assert.True(Wait(Function() SlaveState() = e_acoNodeState.ns_Pre_operational))
        C("txtdata0").Text = "01"
        Click("btnSend")
        Assert.True(Wait(Function() SlaveState() = e_acoNodeState.ns_Operational))
        Dim shown As String = Nothing
        OnDialog(Sub(d)
                     ' The message box text is read from its private msgbox_text field, then the
                     ' box is closed.
                     shown = d.GetType().GetField("msgbox_text", Flags).GetValue(d)
                     d.Close()
                 End Sub)
        ' "zz" is not a hex COB-ID, so Send refuses it.
        C("txtCobID").Text = "zz"
        Click("btnSend")
        Assert.Equal("Invalid input!", shown)
        shown = Nothing
        OnDialog(Sub(d)
                     shown = d.GetType().GetField("msgbox_text", Flags).GetValue(d)
                     d.Close()
                 End Sub)
        C("txtCobID").Text = "0"
        ' With no length chosen, Send refuses even a valid COB-ID.
        CType(C("cmlength"), ComboBox).SelectedIndex = -1
        Click("btnSend")
        Assert.Equal("Invalid input!", shown)
    End Sub

    <Fact> Sub SlaveEmcyIsLogged()
        Running()
        ' EMCY code 0x4200, error register 0 and the five bytes of "ERROR".
        Assert.Equal(0UI, acoSendEmcy(hSlave, &H4200, 0, 0, Text.Encoding.ASCII.GetBytes("ERROR")))
        Assert.True(Wait(Function() Log().Contains("Receive a emergency event from node 2!")))
    End Sub

    <Fact> Sub SlaveTpdoLandsInMaster2001()
        Running()
        SetSlave(42)
        ' Writing 42 into the slave's 0x2000 shows up in the master's 0x2001 sub 1, and 42 is
        ' 0x2a.
        Assert.True(Wait(Function() Log().Contains("The Data in [2001sub01] is Changed")))
        Pick(False)
        Assert.Equal("0x2a", Read("2001"))
    End Sub

    <Fact> Sub StopThenStartReusesTheNetwork_CloseFreesIt()
        Running()
        Click("btnStop")
        Assert.Equal("Stop", C("masterState").Text)
        Assert.True(Wait(Function() SlaveState() = e_acoNodeState.ns_Stopped))
        Click("btnStart")
        ' An empty log after this Start shows no node or network was created again.
        Assert.Equal("", Log())
        Assert.Equal("Operational", C("masterState").Text)
        Assert.True(Wait(Function() SlaveState() = e_acoNodeState.ns_Operational))
        ' The thread is taken before Stop, because Stop may replace or clear the field.
        Dim polling As Threading.Thread = GetType(MasterFrom).GetField("MessageThread", Flags).GetValue(f)
        Click("btnStop")
        Assert.False(polling.IsAlive) ' Stop waits for the polling round, so no thread meets Remove or the next Start
        Click("btnStart")
        Dim hMaster As UInteger = GetType(MasterFrom).GetField("hMaster", Flags).GetValue(f)
        f.Close()
        ' Closing the form frees the master node, so its handle no longer has a role.
        Assert.Equal(e_nodeRole.UnknownRole, acoGetNodeRole(hMaster))
    End Sub

    <Fact> Sub OpenedEdsFileIsUsedAtNextStart()
        Dim other = Path.Combine(Path.GetTempPath(), "NotAnEds.EDS")
        ' The file exists but is not an EDS, so importing it must fail.
        File.WriteAllText(other, "not an EDS")
        OnDialog(Sub(d)
                     Dim all = New List(Of Control)({d})
                     ' Gathers every control of the dialog breadth-first: the list grows while it
                     ' is walked, and the loop ends once the index passes its end.
                     For i = 0 To Integer.MaxValue
                         If i >= all.Count Then Exit For
                         all.AddRange(all(i).Controls.Cast(Of Control)())
                     Next
                     ' The editable combo box is the file name field; the Open button's text may
                     ' carry an "&" accelerator.
                     all.OfType(Of ComboBox)().First(Function(x) x.DropDownStyle = ComboBoxStyle.DropDown).Text = other
                     all.OfType(Of Button)().First(Function(x) x.Text.Replace("&", "") = "Open").PerformClick()
                 End Sub)
        Click("btnOpen")
        ' The chosen file is shown at once but only used by the next Start.
        Assert.EndsWith("NotAnEds.EDS", C("lbEdsFile").Text)
        Click("btnStart")
        Assert.Equal("Create node successes!|Import EDS file failed!", Log())
    End Sub

End Class
