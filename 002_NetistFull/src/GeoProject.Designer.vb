<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GeoProject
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GeoProject))
        Me.NetView = New NetistFull.NetView()
        Me.SuspendLayout()
        '
        'NetView
        '
        Me.NetView.BackColor = System.Drawing.Color.White
        Me.NetView.CurrentMouseMode = NetistFull.NetView.MouseMode.Pan
        Me.NetView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NetView.Location = New System.Drawing.Point(0, 0)
        Me.NetView.Margin = New System.Windows.Forms.Padding(4)
        Me.NetView.Name = "NetView"
        Me.NetView.Size = New System.Drawing.Size(846, 496)
        Me.NetView.TabIndex = 0
        Me.NetView.UsedCoordinateType = NetistFull.NetistOptions.CoordinateType.Geodetic
        '
        'GeoProject
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(846, 496)
        Me.Controls.Add(Me.NetView)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "GeoProject"
        Me.Text = "GeoProject"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents NetView As NetView
End Class
