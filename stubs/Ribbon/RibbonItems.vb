' Stand-in for the WinForms ribbon control library (NuGet RibbonWinForms): the items of the ribbon.
' Written from its callers (MainFormV2); each item shows itself as a ToolStrip item (its View).
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing

Namespace System.Windows.Forms

    ''' <summary>
    ''' Only a few of the library's size modes are here; its enumeration also has larger ones such
    ''' as Medium and Large.
    ''' </summary>
    Public Enum RibbonElementSizeMode
        None
        Overflow
        Compact
    End Enum

    ''' <summary>
    ''' The library also has Up and Right. Here the value is only stored and never read.
    ''' </summary>
    Public Enum RibbonArrowDirection
        Down
        Left
    End Enum

    ''' <summary>
    ''' The library also has SplitDropDown; only plain and drop-down buttons are here.
    ''' </summary>
    Public Enum RibbonButtonStyle
        Normal
        DropDown
    End Enum

    ''' <summary>
    ''' A list of tabs, panels or items that tells its owner (Changed) when items come or go, and
    ''' tells each item which list it is in (for CheckedGroup).
    ''' </summary>
    Public Class RibbonCollection(Of T)
        Inherits Collection(Of T)

        Friend Changed As Action

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            Dim ribbonItem = TryCast(item, RibbonItem)
            If ribbonItem IsNot Nothing Then ribbonItem.Siblings = Me
            Changed?.Invoke()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            MyBase.SetItem(index, item)
            Changed?.Invoke()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            Changed?.Invoke()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Changed?.Invoke()
        End Sub
    End Class

    Public Class RibbonItemEventArgs
        Inherits EventArgs

        Public Sub New(item As RibbonItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As RibbonItem
    End Class

    ''' <summary>
    ''' Common base of the items. Text and images set at any time show on the item's View, the
    ''' ToolStrip item that the ribbon, the orb menu or a drop-down made for it.
    ''' </summary>
    Public MustInherit Class RibbonItem
        Inherits Component

        Public Enum RibbonItemTextAlignment
            Left
            Center
            Right
        End Enum

        Private mText As String
        Private mImage As Image
        Private mSmallImage As Image
        Private mView As ToolStripItem
        Private mLargeView As Boolean

        Friend Siblings As IEnumerable

        Public Event Click As EventHandler

        Public Property Tag As Object
        ''' <summary>
        ''' Kept as set but never read: views here place their text as ToolStrip does, unlike the
        ''' library, which aligns the text by this value.
        ''' </summary>
        Public Property TextAlignment As RibbonItemTextAlignment

        Public Property Text As String
            Get
                Return mText
            End Get
            Set(value As String)
                mText = value
                If mView IsNot Nothing Then mView.Text = value
            End Set
        End Property

        Public Property Image As Image
            Get
                Return mImage
            End Get
            Set(value As Image)
                mImage = value
                ShowImage()
            End Set
        End Property

        Public Property SmallImage As Image
            Get
                Return mSmallImage
            End Get
            Set(value As Image)
                mSmallImage = value
                ShowImage()
            End Set
        End Property

        Friend ReadOnly Property View As ToolStripItem
            Get
                Return mView
            End Get
        End Property

        Friend ReadOnly Property LargeView As Boolean
            Get
                Return mLargeView
            End Get
        End Property

        ''' <summary>Disposes the views from index on of a strip or menu that is built again.</summary>
        Friend Shared Sub ClearViews(views As ToolStripItemCollection, Optional index As Integer = 0)
            Dim old = views.Cast(Of ToolStripItem)().Skip(index).ToList()
            old.ForEach(Sub(v) views.Remove(v))
            old.ForEach(Sub(v) v.Dispose())
        End Sub

        ''' <summary>Makes the item's View; large views show Image, the others SmallImage.</summary>
        Friend MustOverride Function CreateView(inMenu As Boolean) As ToolStripItem

        Protected Sub SetView(view As ToolStripItem, large As Boolean)
            mView = view
            mLargeView = large
            view.Text = mText
            ShowImage()
            AddHandler view.Disposed, Sub() If mView Is view Then mView = Nothing
        End Sub

        Private Sub ShowImage()
            If mView Is Nothing Then Return
            mView.Image = If(mLargeView, If(mImage, mSmallImage), If(mSmallImage, mImage))
        End Sub

        Public Sub PerformClick()
            OnClick(EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnClick(e As EventArgs)
            RaiseEvent Click(Me, e)
        End Sub
    End Class

    Public Class RibbonSeparator
        Inherits RibbonItem

        Friend Overrides Function CreateView(inMenu As Boolean) As ToolStripItem
            Dim view As New ToolStripSeparator()
            SetView(view, True)
            Return view
        End Function
    End Class

    ''' <summary>
    ''' A button: a click raises Click (with CheckOnClick it first toggles Checked and unchecks the
    ''' buttons of the same CheckedGroup in its list). With Style DropDown it opens DropDownItems, and
    ''' a click on one of them raises DropDownItemClicked with that item.
    ''' </summary>
    Public Class RibbonButton
        Inherits RibbonItem

        Private mChecked As Boolean

        Public Event DropDownItemClicked As EventHandler(Of RibbonItemEventArgs)

        Public Sub New()
            DropDownItems.Changed = AddressOf FillDropDown
        End Sub

        Public ReadOnly Property DropDownItems As New RibbonCollection(Of RibbonItem)
        Public Property Style As RibbonButtonStyle
        Public Property CheckOnClick As Boolean
        Public Property CheckedGroup As String
        Public Property MaxSizeMode As RibbonElementSizeMode
        ''' <summary>
        ''' Kept as set but never read; the drop-down opens wherever ToolStripDropDownButton puts
        ''' it.
        ''' </summary>
        Public Property DropDownArrowDirection As RibbonArrowDirection

        Public Property Checked As Boolean
            Get
                Return mChecked
            End Get
            Set(value As Boolean)
                mChecked = value
                Dim button = TryCast(View, ToolStripButton)
                If button IsNot Nothing Then button.Checked = value
            End Set
        End Property

        Protected Overrides Sub OnClick(e As EventArgs)
            If CheckOnClick Then
                Checked = Not Checked
                If Checked AndAlso Not String.IsNullOrEmpty(CheckedGroup) AndAlso Siblings IsNot Nothing Then
                    For Each other In Siblings.OfType(Of RibbonButton)()
                        If other IsNot Me AndAlso other.CheckedGroup = CheckedGroup Then other.Checked = False
                    Next
                End If
            End If
            MyBase.OnClick(e)
        End Sub

        Protected Overridable Sub OnDropDownItemClicked(e As RibbonItemEventArgs)
            RaiseEvent DropDownItemClicked(Me, e)
        End Sub

        Friend Overrides Function CreateView(inMenu As Boolean) As ToolStripItem
            Dim large = Not inMenu AndAlso MaxSizeMode = RibbonElementSizeMode.None
            Dim view As ToolStripItem
            If inMenu Then
                view = New ToolStripMenuItem()
            ElseIf Style = RibbonButtonStyle.DropDown Then
                view = New ToolStripDropDownButton()
            Else
                view = New ToolStripButton() With {.Checked = mChecked}
            End If
            If Not inMenu Then
                view.TextImageRelation = If(large, TextImageRelation.ImageAboveText, TextImageRelation.ImageBeforeText)
                view.ImageScaling = If(large, ToolStripItemImageScaling.None, ToolStripItemImageScaling.SizeToFit)
            End If
            If Style <> RibbonButtonStyle.DropDown OrElse inMenu Then AddHandler view.Click, Sub() PerformClick()
            SetView(view, large)
            FillDropDown()
            Return view
        End Function

        Private Sub FillDropDown()
            Dim dropDown = TryCast(View, ToolStripDropDownButton)
            If dropDown Is Nothing Then Return
            ClearViews(dropDown.DropDownItems)
            For Each item In DropDownItems
                Dim itemView = item.CreateView(True)
                AddHandler itemView.Click, Sub() OnDropDownItemClicked(New RibbonItemEventArgs(item))
                dropDown.DropDownItems.Add(itemView)
            Next
        End Sub
    End Class

    Public Class RibbonOrbMenuItem
        Inherits RibbonButton
    End Class

    Public Class RibbonOrbRecentItem
        Inherits RibbonButton

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            Me.Text = text
        End Sub
    End Class

    Public Class RibbonPanel
        Inherits Component

        Public ReadOnly Property Items As New RibbonCollection(Of RibbonItem)
        Public Property Text As String
        ''' <summary>
        ''' Both ButtonMore properties are kept as set but never read: no panel here draws the
        ''' corner button that the library's panel shows.
        ''' </summary>
        Public Property ButtonMoreVisible As Boolean = True
        Public Property ButtonMoreEnabled As Boolean = True
    End Class

    Public Class RibbonTab
        Inherits Component

        Public ReadOnly Property Panels As New RibbonCollection(Of RibbonPanel)
        Public Property Text As String
    End Class

End Namespace
