''' <summary>
''' The main window: the toolbar that Runing fills, a status strip for progress, and the signed-in
''' connection to the server, whose replies it hands on as events.
''' </summary>
Public Class Form1
    Inherits System.Windows.Forms.Form

    Public WithEvents MainToolStrip As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
    Public LogoToolStripLabel As New ToolStripLabel With {.Alignment = ToolStripItemAlignment.Right}
    Public MainStatusStrip As New StatusStrip
    Public LoadingLabel As New ToolStripStatusLabel With {.Visible = False}
    Public StateText As New ToolStripStatusLabel
    Public Progress As New ToolStripProgressBar With {.Visible = False}
    Public MainContextMenu As New ContextMenuStrip
    Public StartCollectMenuItem As New ToolStripMenuItem("开始采集")

    ' The toolbar's art is missing: each image is a blank placeholder.
    Public bg_cj As Image = New Bitmap(48, 48), bg_ck As Image = New Bitmap(48, 48), bg_rw As Image = New Bitmap(48, 48)
    Public News As Image = New Bitmap(48, 48), Cog As Image = New Bitmap(48, 48), library As Image = New Bitmap(48, 48)
    Public Globe_Inactive As Image = New Bitmap(48, 48), showreel As Image = New Bitmap(48, 48)
    Public bg_User As Image = New Bitmap(48, 48), _32 As Image = New Bitmap(48, 48), logo As Image = New Bitmap(120, 48)

    Public WithEvents Client As MyClient

    Public Event ResetPasswordOk()
    Public Event ResetPasswordErr()
    ''' <summary>A reply of the server that is not an answer to a password change.</summary>
    Public Event ServerCommand(ByVal e As String)

    Public Sub New()
        Text = "淘客采集大师"
        ClientSize = New Size(960, 640)
        StartPosition = FormStartPosition.CenterScreen
        MainToolStrip.Items.Add(LogoToolStripLabel)
        MainStatusStrip.Items.AddRange(New ToolStripItem() {LoadingLabel, StateText, Progress})
        MainContextMenu.Items.Add(StartCollectMenuItem)
        ContextMenuStrip = MainContextMenu
        Controls.Add(MainToolStrip)
        Controls.Add(MainStatusStrip)
    End Sub

    ''' <summary>Sends a message to the server; callable from worker threads.</summary>
    Public Function SendMessage(ByVal msg As String) As Boolean
        If Client Is Nothing Then Return False
        If InvokeRequired Then Return CBool(Invoke(New Func(Of String, Boolean)(AddressOf SendMessage), msg))
        Return Client.SetMessage(msg)
    End Function

    Public Sub ShowAbout()
        MessageBox.Show(Text & " " & Application.ProductVersion, "关于我们", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub OnReceive(ByVal msg As String) Handles Client.ReceivMessage
        Select Case msg
            Case "[修改密码成功]"
                RaiseEvent ResetPasswordOk()
            Case "[修改密码失败]"
                RaiseEvent ResetPasswordErr()
            Case Else
                RaiseEvent ServerCommand(msg)
        End Select
    End Sub

    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        If Client IsNot Nothing Then Client.DisConnect()
    End Sub
End Class
