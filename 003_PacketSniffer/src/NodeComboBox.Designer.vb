Partial Class NodeComboBox

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'NodeComboBox
        '
        Me.ResumeLayout(False)

    End Sub

End Class
