<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ListFriend = New System.Windows.Forms.ListView()
        Me.txtMessage = New System.Windows.Forms.TextBox()
        Me.btnFriends = New System.Windows.Forms.Button()
        Me.btnCheck = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ListFriend
        '
        Me.ListFriend.Groups.Add(New System.Windows.Forms.ListViewGroup("ListViewGroupFriend", "好友"))
        Me.ListFriend.Groups.Add(New System.Windows.Forms.ListViewGroup("ListViewGroupDelete", "被删除"))
        Me.ListFriend.Groups.Add(New System.Windows.Forms.ListViewGroup("ListViewGroupBlack", "被拉黑"))
        Me.ListFriend.Location = New System.Drawing.Point(12, 12)
        Me.ListFriend.Name = "ListFriend"
        Me.ListFriend.Size = New System.Drawing.Size(360, 300)
        Me.ListFriend.TabIndex = 0
        Me.ListFriend.UseCompatibleStateImageBehavior = False
        '
        'txtMessage
        '
        Me.txtMessage.Location = New System.Drawing.Point(12, 320)
        Me.txtMessage.Multiline = True
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.Size = New System.Drawing.Size(360, 60)
        Me.txtMessage.TabIndex = 1
        '
        'btnFriends
        '
        Me.btnFriends.Location = New System.Drawing.Point(12, 390)
        Me.btnFriends.Name = "btnFriends"
        Me.btnFriends.Size = New System.Drawing.Size(170, 30)
        Me.btnFriends.TabIndex = 2
        Me.btnFriends.Text = "获取好友"
        '
        'btnCheck
        '
        Me.btnCheck.Location = New System.Drawing.Point(202, 390)
        Me.btnCheck.Name = "btnCheck"
        Me.btnCheck.Size = New System.Drawing.Size(170, 30)
        Me.btnCheck.TabIndex = 3
        Me.btnCheck.Text = "开始检测"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 432)
        Me.Controls.Add(Me.ListFriend)
        Me.Controls.Add(Me.txtMessage)
        Me.Controls.Add(Me.btnFriends)
        Me.Controls.Add(Me.btnCheck)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "好友检测工具"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListFriend As System.Windows.Forms.ListView
    Friend WithEvents txtMessage As System.Windows.Forms.TextBox
    Friend WithEvents btnFriends As System.Windows.Forms.Button
    Friend WithEvents btnCheck As System.Windows.Forms.Button
End Class
