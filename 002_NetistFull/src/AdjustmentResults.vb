' Declares the results form's fields and designer members. Two shared format strings set how
' station and observation numbers are shown. Instance fields hold the adjustment process, project
' data and project the form reads from. Friend WithEvents members declare the list column headers,
' panels, tab pages, copy context menu and toolstrip items. Dispose releases the designer's
' component container before the base form cleans up.
Imports MatLibO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AdjustmentResults
    Inherits System.Windows.Forms.Form

    'Nombre de cifres significatifs après la virgule pour l'affichage des résultats
    'm% stat
    'g% obs
    Private Shared mF As String = "0.0000"
    ''' <summary>
    ''' In the custom format "0.0000" each zero after the point forces a digit, so 1.5 prints as
    ''' "1.5000" and 2.123456 as "2.1235". Being Shared, both strings apply to every open instance
    ''' of this form.
    ''' </summary>
    Private Shared gF As String = "0.0000"

#Region "Properties"

    Private _geoProc As NetistFull.Adjustment.AdjustmentProcess
    Private _dataD As Projdata
    Private _prj As INetistProject
    Private customTabBrush As System.Drawing.Drawing2D.LinearGradientBrush

#End Region

#Region "DesignerCode"

    ''' <summary>
    ''' Container for designer-created components; Dispose frees everything added to it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base form's Dispose run even if disposing the container throws.
        Try
            ' When disposing is False the call comes from finalization, so other managed objects
            ' must not be touched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' WithEvents lets event handlers attach to these controls through Handles clauses.
    ''' </summary>
    Friend WithEvents lv_stations_coord3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lv_stations_SdE As System.Windows.Forms.ColumnHeader
    Friend WithEvents lv_stations_SdN As System.Windows.Forms.ColumnHeader
    Friend WithEvents lv_stations_SdU As System.Windows.Forms.ColumnHeader
    Friend WithEvents pnl_adjObsList As System.Windows.Forms.Panel
    Friend WithEvents pnl_adjObsTab As System.Windows.Forms.Panel
    Friend WithEvents pnl_statList As System.Windows.Forms.Panel
    Friend WithEvents pnl_statTab As System.Windows.Forms.Panel
    Friend WithEvents pnl_graphsChart As System.Windows.Forms.Panel
    Friend WithEvents pnl_graphsTab As System.Windows.Forms.Panel
    Friend WithEvents cms_CopyList As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cms_copyTsmi As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents tbp_ellipseAbs As System.Windows.Forms.TabPage
    Friend WithEvents tbp_ellipseRel As System.Windows.Forms.TabPage
    Friend WithEvents toolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CopyToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbtn_stationAcc As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsmi_dataNoise As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_datumNoise As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_fullNoise As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ts_export As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tsmi_printSummary As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tss1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmi_matrix As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnl_ellipseList As System.Windows.Forms.Panel
    Friend WithEvents pnl_ellipseTab As System.Windows.Forms.Panel
    Friend WithEvents lv_stations_noise As System.Windows.Forms.ColumnHeader
    Friend WithEvents tsmi_covMatrixText As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmi_covMatrixExcel As System.Windows.Forms.ToolStripMenuItem

#End Region

End Class
