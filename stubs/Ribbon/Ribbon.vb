' Stand-in for the WinForms ribbon control library (NuGet RibbonWinForms): the ribbon, its orb menu
' and its form. Written from its callers (MainFormV2), built from plain ToolStrips.
Imports System.Drawing

Namespace System.Windows.Forms

    Public Enum RibbonOrbStyle
        Office_2013
    End Enum

    Public Enum RibbonTheme
        Blue
    End Enum

    ''' <summary>The form that holds a ribbon; a plain Form.</summary>
    Public Class RibbonForm
        Inherits Form
    End Class

    Public Class RibbonQuickAccessToolbar
        Public Property Visible As Boolean = True
    End Class

    ''' <summary>
    ''' The orb menu: MenuItems, then RecentItemsCaption and RecentItems. It is rebuilt whenever
    ''' either list changes.
    ''' </summary>
    Public Class RibbonOrbDropDown
        Inherits ContextMenuStrip

        Private mRecentItemsCaption As String

        Public Sub New()
            MenuItems.Changed = AddressOf Fill
            RecentItems.Changed = AddressOf Fill
        End Sub

        Public ReadOnly Property MenuItems As New RibbonCollection(Of RibbonItem)
        Public ReadOnly Property RecentItems As New RibbonCollection(Of RibbonItem)
        Public Property BorderRoundness As Integer

        Public Property RecentItemsCaption As String
            Get
                Return mRecentItemsCaption
            End Get
            Set(value As String)
                mRecentItemsCaption = value
                Fill()
            End Set
        End Property

        Private Sub Fill()
            RibbonItem.ClearViews(Items)
            For Each item In MenuItems
                Items.Add(item.CreateView(True))
            Next
            Items.Add(New ToolStripSeparator())
            Items.Add(New ToolStripLabel(mRecentItemsCaption) With {.Enabled = False})
            For Each item In RecentItems
                Items.Add(item.CreateView(True))
            Next
        End Sub
    End Class

    ''' <summary>
    ''' The ribbon, docked at the top of its form: a strip with the orb button (opening OrbDropDown)
    ''' and one button a tab, and below it the panels of the chosen tab, each a titled box with its
    ''' items as buttons. The panels are laid out again whenever a tab is chosen.
    ''' </summary>
    Public Class Ribbon
        Inherits Control

        Private ReadOnly mHeader As New ToolStrip() With {.GripStyle = ToolStripGripStyle.Hidden, .Dock = DockStyle.Top, .ShowItemToolTips = False}
        Private ReadOnly mOrb As New ToolStripDropDownButton()
        Private ReadOnly mBody As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .WrapContents = False}
        Private mActiveTab As RibbonTab

        Public Sub New()
            Dock = DockStyle.Top
            mOrb.DropDown = OrbDropDown
            mHeader.Items.Add(mOrb)
            Controls.Add(mBody)
            Controls.Add(mHeader)
            Tabs.Changed = Sub() If Created Then ShowTabs()
        End Sub

        Public ReadOnly Property Tabs As New RibbonCollection(Of RibbonTab)
        Public ReadOnly Property OrbDropDown As New RibbonOrbDropDown()
        Public ReadOnly Property QuickAcessToolbar As New RibbonQuickAccessToolbar()
        Public Property Minimized As Boolean
        Public Property OrbStyle As RibbonOrbStyle
        Public Property RibbonTabFont As Font
        Public Property TabsMargin As Padding
        Public Property ThemeColor As RibbonTheme

        Public Property OrbText As String
            Get
                Return mOrb.Text
            End Get
            Set(value As String)
                mOrb.Text = value
            End Set
        End Property

        Public Property OrbImage As Image
            Get
                Return mOrb.Image
            End Get
            Set(value As Image)
                mOrb.Image = value
            End Set
        End Property

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            ShowTabs()
        End Sub

        Private Sub ShowTabs()
            RibbonItem.ClearViews(mHeader.Items, 1)
            If Not Tabs.Contains(mActiveTab) Then mActiveTab = Tabs.FirstOrDefault()
            For Each ribbonTab In Tabs
                Dim button As New ToolStripButton(ribbonTab.Text) With {.Checked = ribbonTab Is mActiveTab}
                If RibbonTabFont IsNot Nothing Then button.Font = RibbonTabFont
                AddHandler button.Click, Sub()
                                             mActiveTab = ribbonTab
                                             ShowTabs()
                                         End Sub
                mHeader.Items.Add(button)
            Next
            ShowPanels()
        End Sub

        Private Sub ShowPanels()
            For Each box In mBody.Controls.Cast(Of Control)().ToList()
                box.Dispose()
            Next
            If mActiveTab Is Nothing Then Return
            For Each panel In mActiveTab.Panels
                Dim strip As New ToolStrip() With {.GripStyle = ToolStripGripStyle.Hidden, .Dock = DockStyle.Fill,
                    .ShowItemToolTips = False, .LayoutStyle = ToolStripLayoutStyle.Flow}
                Dim flow = DirectCast(strip.LayoutSettings, FlowLayoutSettings)
                flow.FlowDirection = FlowDirection.TopDown
                For Each item In panel.Items
                    Dim view = item.CreateView(False)
                    ' A large item (or a separator) fills its column: its margin leaves no room.
                    If item.LargeView Then view.Margin = New Padding(view.Margin.Left, view.Margin.Top, view.Margin.Right, Height)
                    strip.Items.Add(view)
                Next
                Dim box As New GroupBox() With {.Text = panel.Text.Replace("&", "&&"), .Height = mBody.ClientSize.Height - 6}
                box.Controls.Add(strip)
                mBody.Controls.Add(box)
                box.Width = strip.GetPreferredSize(New Size(0, box.DisplayRectangle.Height)).Width + box.Padding.Horizontal + 6
            Next
        End Sub
    End Class

End Namespace
