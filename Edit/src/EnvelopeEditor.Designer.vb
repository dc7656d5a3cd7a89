Partial Class EnvelopeEditor
    Inherits System.Windows.Forms.UserControl

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'Envelope
        '
        Me.Name = "Envelope"
        Me.Size = New System.Drawing.Size(568, 307)
        Me.ResumeLayout(False)

    End Sub

End Class
