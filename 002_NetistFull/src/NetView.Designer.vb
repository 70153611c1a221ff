<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NetView
    Inherits System.Windows.Forms.UserControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
                If tempCursor IsNot Nothing Then
                    tempCursor.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.strip_Lower = New System.Windows.Forms.StatusStrip()
        Me.tslbl_x = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tslbl_y = New System.Windows.Forms.ToolStripStatusLabel()
        Me.strip_Lower.SuspendLayout()
        Me.SuspendLayout()
        '
        'strip_Lower
        '
        Me.strip_Lower.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslbl_x, Me.tslbl_y})
        Me.strip_Lower.Location = New System.Drawing.Point(0, 386)
        Me.strip_Lower.Name = "strip_Lower"
        Me.strip_Lower.Size = New System.Drawing.Size(586, 22)
        Me.strip_Lower.TabIndex = 0
        Me.strip_Lower.Text = "sst_netView"
        '
        'tslbl_x
        '
        Me.tslbl_x.Name = "tslbl_x"
        Me.tslbl_x.Size = New System.Drawing.Size(39, 17)
        Me.tslbl_x.Text = "tslbl_x"
        '
        'tslbl_y
        '
        Me.tslbl_y.Name = "tslbl_y"
        Me.tslbl_y.Size = New System.Drawing.Size(40, 17)
        Me.tslbl_y.Text = "tslbl_y"
        '
        'NetView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.strip_Lower)
        Me.Name = "NetView"
        Me.Size = New System.Drawing.Size(586, 408)
        Me.strip_Lower.ResumeLayout(False)
        Me.strip_Lower.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents strip_Lower As System.Windows.Forms.StatusStrip
    Friend WithEvents tslbl_x As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tslbl_y As System.Windows.Forms.ToolStripStatusLabel

End Class
