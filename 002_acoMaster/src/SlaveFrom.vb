Namespace acoMaster
''' <summary>
''' The add-slave dialog of the master: the device the slave hangs on and its node ID.
''' MasterFrom and masterNode read cbDevice.Text and txtNodeId.Text after OK.
''' </summary>
Public Class SlaveFrom

    Public Sub New()
        InitializeComponent()
        cbDevice.SelectedIndex = 0
    End Sub

    Public Sub New(ByVal device As String)
        Me.New()
        cbDevice.Text = device
    End Sub

End Class
End Namespace
