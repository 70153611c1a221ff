<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DodosProject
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DodosProject))
        Me.nv_ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.lbl_nostations = New System.Windows.Forms.Label()
        Me.NetView1 = New NetistFull.NetView()
        Me.SuspendLayout()
        '
        'nv_ProgressBar
        '
        Me.nv_ProgressBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nv_ProgressBar.Location = New System.Drawing.Point(821, 427)
        Me.nv_ProgressBar.Name = "nv_ProgressBar"
        Me.nv_ProgressBar.Size = New System.Drawing.Size(214, 20)
        Me.nv_ProgressBar.TabIndex = 1
        Me.nv_ProgressBar.UseWaitCursor = True
        Me.nv_ProgressBar.Visible = False
        '
        'lbl_nostations
        '
        Me.lbl_nostations.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbl_nostations.ForeColor = System.Drawing.Color.Red
        Me.lbl_nostations.Location = New System.Drawing.Point(821, 427)
        Me.lbl_nostations.Name = "lbl_nostations"
        Me.lbl_nostations.Size = New System.Drawing.Size(214, 20)
        Me.lbl_nostations.TabIndex = 2
        Me.lbl_nostations.Text = "No horizontal position info."
        Me.lbl_nostations.Visible = False
        '
        'NetView1
        '
        Me.NetView1.BackColor = System.Drawing.Color.White
        Me.NetView1.CurrentMouseMode = NetistFull.NetView.MouseMode.Pan
        Me.NetView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NetView1.Location = New System.Drawing.Point(0, 0)
        Me.NetView1.Margin = New System.Windows.Forms.Padding(4)
        Me.NetView1.Name = "NetView1"
        Me.NetView1.Size = New System.Drawing.Size(1035, 447)
        Me.NetView1.TabIndex = 0
        Me.NetView1.UsedCoordinateType = NetistFull.NetistOptions.CoordinateType.Geodetic
        '
        'DodosProject
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1035, 447)
        Me.Controls.Add(Me.lbl_nostations)
        Me.Controls.Add(Me.nv_ProgressBar)
        Me.Controls.Add(Me.NetView1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "DodosProject"
        Me.Text = "DodosProject"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents NetView1 As NetView
    Friend WithEvents nv_ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lbl_nostations As System.Windows.Forms.Label
End Class
