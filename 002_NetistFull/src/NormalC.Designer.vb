<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NormalC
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
        Me.pnl = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gb_rankDef = New System.Windows.Forms.GroupBox()
        Me.lstBox_rankDef = New System.Windows.Forms.ListBox()
        Me.lbl_mc = New System.Windows.Forms.Label()
        Me.lbl_num = New System.Windows.Forms.Label()
        Me.lst_constraints = New System.Windows.Forms.ListView()
        Me.colName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colContainsApriori = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colCoord1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.pnl2 = New System.Windows.Forms.Panel()
        Me.btn_ok = New System.Windows.Forms.Button()
        Me.btn_cancel = New System.Windows.Forms.Button()
        Me.pnl.SuspendLayout()
        Me.gb_rankDef.SuspendLayout()
        Me.pnl2.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnl
        '
        Me.pnl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl.Controls.Add(Me.Label1)
        Me.pnl.Controls.Add(Me.gb_rankDef)
        Me.pnl.Controls.Add(Me.lst_constraints)
        Me.pnl.Location = New System.Drawing.Point(0, 0)
        Me.pnl.Margin = New System.Windows.Forms.Padding(4)
        Me.pnl.Name = "pnl"
        Me.pnl.Size = New System.Drawing.Size(569, 296)
        Me.pnl.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 271)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(199, 16)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Click station Height to constrain"
        '
        'gb_rankDef
        '
        Me.gb_rankDef.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.gb_rankDef.Controls.Add(Me.lstBox_rankDef)
        Me.gb_rankDef.Controls.Add(Me.lbl_mc)
        Me.gb_rankDef.Controls.Add(Me.lbl_num)
        Me.gb_rankDef.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gb_rankDef.Location = New System.Drawing.Point(293, 16)
        Me.gb_rankDef.Margin = New System.Windows.Forms.Padding(4)
        Me.gb_rankDef.Name = "gb_rankDef"
        Me.gb_rankDef.Padding = New System.Windows.Forms.Padding(4)
        Me.gb_rankDef.Size = New System.Drawing.Size(263, 250)
        Me.gb_rankDef.TabIndex = 7
        Me.gb_rankDef.TabStop = False
        Me.gb_rankDef.Text = "Network Rank Deficiency"
        '
        'lstBox_rankDef
        '
        Me.lstBox_rankDef.ForeColor = System.Drawing.Color.OrangeRed
        Me.lstBox_rankDef.FormattingEnabled = True
        Me.lstBox_rankDef.ItemHeight = 16
        Me.lstBox_rankDef.Location = New System.Drawing.Point(8, 26)
        Me.lstBox_rankDef.Margin = New System.Windows.Forms.Padding(4)
        Me.lstBox_rankDef.Name = "lstBox_rankDef"
        Me.lstBox_rankDef.Size = New System.Drawing.Size(247, 132)
        Me.lstBox_rankDef.TabIndex = 1
        '
        'lbl_mc
        '
        Me.lbl_mc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_mc.Location = New System.Drawing.Point(6, 196)
        Me.lbl_mc.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_mc.Name = "lbl_mc"
        Me.lbl_mc.Size = New System.Drawing.Size(140, 32)
        Me.lbl_mc.TabIndex = 2
        Me.lbl_mc.Text = "Minimum number of required constraints :"
        '
        'lbl_num
        '
        Me.lbl_num.AutoSize = True
        Me.lbl_num.ForeColor = System.Drawing.Color.OrangeRed
        Me.lbl_num.Location = New System.Drawing.Point(148, 212)
        Me.lbl_num.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_num.Name = "lbl_num"
        Me.lbl_num.Size = New System.Drawing.Size(56, 16)
        Me.lbl_num.TabIndex = 5
        Me.lbl_num.Text = "Number"
        '
        'lst_constraints
        '
        Me.lst_constraints.AllowColumnReorder = True
        Me.lst_constraints.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colContainsApriori, Me.colCoord1})
        Me.lst_constraints.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.lst_constraints.FullRowSelect = True
        Me.lst_constraints.GridLines = True
        Me.lst_constraints.Location = New System.Drawing.Point(6, 16)
        Me.lst_constraints.Margin = New System.Windows.Forms.Padding(5)
        Me.lst_constraints.MultiSelect = False
        Me.lst_constraints.Name = "lst_constraints"
        Me.lst_constraints.Size = New System.Drawing.Size(278, 250)
        Me.lst_constraints.TabIndex = 0
        Me.lst_constraints.UseCompatibleStateImageBehavior = False
        Me.lst_constraints.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Control Station"
        Me.colName.Width = 101
        '
        'colContainsApriori
        '
        Me.colContainsApriori.Text = "Apriori Sd"
        Me.colContainsApriori.Width = 91
        '
        'colCoord1
        '
        Me.colCoord1.Text = "Height"
        Me.colCoord1.Width = 82
        '
        'pnl2
        '
        Me.pnl2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnl2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl2.Controls.Add(Me.btn_ok)
        Me.pnl2.Controls.Add(Me.btn_cancel)
        Me.pnl2.Location = New System.Drawing.Point(0, 292)
        Me.pnl2.Margin = New System.Windows.Forms.Padding(4)
        Me.pnl2.Name = "pnl2"
        Me.pnl2.Size = New System.Drawing.Size(564, 40)
        Me.pnl2.TabIndex = 6
        '
        'btn_ok
        '
        Me.btn_ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_ok.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_ok.Location = New System.Drawing.Point(330, 4)
        Me.btn_ok.Margin = New System.Windows.Forms.Padding(4)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.Size = New System.Drawing.Size(109, 31)
        Me.btn_ok.TabIndex = 5
        Me.btn_ok.Text = "Ok"
        Me.btn_ok.UseVisualStyleBackColor = True
        '
        'btn_cancel
        '
        Me.btn_cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_cancel.Location = New System.Drawing.Point(446, 4)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(114, 31)
        Me.btn_cancel.TabIndex = 6
        Me.btn_cancel.Text = "Cancel"
        Me.btn_cancel.UseVisualStyleBackColor = True
        '
        'NormalC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(564, 337)
        Me.Controls.Add(Me.pnl2)
        Me.Controls.Add(Me.pnl)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximumSize = New System.Drawing.Size(580, 375)
        Me.MinimumSize = New System.Drawing.Size(580, 375)
        Me.Name = "NormalC"
        Me.RightToLeftLayout = True
        Me.Text = "NormalC"
        Me.pnl.ResumeLayout(False)
        Me.gb_rankDef.ResumeLayout(False)
        Me.gb_rankDef.PerformLayout()
        Me.pnl2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnl As System.Windows.Forms.Panel
    Friend WithEvents gb_rankDef As System.Windows.Forms.GroupBox
    Friend WithEvents lstBox_rankDef As System.Windows.Forms.ListBox
    Friend WithEvents lbl_mc As System.Windows.Forms.Label
    Friend WithEvents lbl_num As System.Windows.Forms.Label
    Friend WithEvents lst_constraints As System.Windows.Forms.ListView
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colContainsApriori As System.Windows.Forms.ColumnHeader
    Friend WithEvents colCoord1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents pnl2 As System.Windows.Forms.Panel
    Friend WithEvents btn_ok As System.Windows.Forms.Button
    Friend WithEvents btn_cancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
