<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class tracuu
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.luoi = New System.Windows.Forms.DataGridView()
        CType(Me.luoi, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'luoi
        '
        Me.luoi.AllowUserToAddRows = False
        Me.luoi.AllowUserToDeleteRows = False
        Me.luoi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.luoi.Name = "luoi"
        Me.luoi.ReadOnly = True
        Me.luoi.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.luoi.TabIndex = 0
        '
        'tracuu
        '
        Me.ClientSize = New System.Drawing.Size(420, 400)
        Me.Controls.Add(Me.luoi)
        Me.Name = "tracuu"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Tra cứu đơn vị"
        CType(Me.luoi, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents luoi As System.Windows.Forms.DataGridView
End Class
