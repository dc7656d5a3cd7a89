Partial Class MovablePicture

    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Private components As System.ComponentModel.IContainer
    Friend WithEvents menu_MoveToFront As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_MoveToBack As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_BringToFront As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_SendToBack As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu_Delete As System.Windows.Forms.ToolStripMenuItem

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Me.m_OriginalImage Is Nothing) Then Me.m_OriginalImage.Dispose()
            If Not (Me.m_ResizedImage Is Nothing) Then Me.m_ResizedImage.Dispose()
            If Not (Me.m_ImageBuffer Is Nothing) Then Me.m_ImageBuffer.Dispose()
            ' Off the shared converter, so a later zoom does not redraw the freed images.
            Me.m_Convert = Nothing
            If Me.IsManaged() Then
                Me.m_Manager.ObjectChanged(Me)
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menu_MoveToFront = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_MoveToBack = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_BringToFront = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_SendToBack = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu_Delete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menu_MoveToFront, Me.menu_MoveToBack, Me.menu_BringToFront, Me.menu_SendToBack, Me.menu_Delete})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(185, 92)
        '
        'menu_MoveToFront
        '
        Me.menu_MoveToFront.Name = "menu_MoveToFront"
        Me.menu_MoveToFront.Size = New System.Drawing.Size(184, 22)
        Me.menu_MoveToFront.Text = "Move Forward"
        '
        'menu_MoveToBack
        '
        Me.menu_MoveToBack.Name = "menu_MoveToBack"
        Me.menu_MoveToBack.Size = New System.Drawing.Size(184, 22)
        Me.menu_MoveToBack.Text = "Move Back"
        '
        'menu_BringToFront
        '
        Me.menu_BringToFront.Name = "menu_BringToFront"
        Me.menu_BringToFront.Size = New System.Drawing.Size(184, 22)
        Me.menu_BringToFront.Text = "Bring to Front"
        '
        'menu_SendToBack
        '
        Me.menu_SendToBack.Name = "menu_SendToBack"
        Me.menu_SendToBack.Size = New System.Drawing.Size(184, 22)
        Me.menu_SendToBack.Text = "Move to Background"
        '
        'menu_Delete
        '
        Me.menu_Delete.Name = "menu_Delete"
        Me.menu_Delete.Size = New System.Drawing.Size(184, 22)
        Me.menu_Delete.Text = "Delete"
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
