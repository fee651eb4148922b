' Stand-in for the DevExpress WinForms controls (DevExpress.XtraBars): a bar manager that shows its main menu
' as a ToolStrip and popup menus as context menus, with the members that DALRENOR calls. Not the vendor's code.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils

Namespace DevExpress.XtraBars
    Public Enum BarDockStyle
        None
        Left
        Top
        Right
        Bottom
    End Enum

    Public Delegate Sub ItemClickEventHandler(ByVal sender As Object, ByVal e As ItemClickEventArgs)

    Public Class BarItemLink
        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property OwnerItem As BarItem
        Public Sub New(ByVal item As BarItem, ByVal ownerItem As BarItem)
            Me.Item = item
            Me.OwnerItem = ownerItem
        End Sub
    End Class

    Public Class ItemClickEventArgs
        Inherits EventArgs
        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property Link As BarItemLink
        Public Sub New(ByVal item As BarItem, ByVal link As BarItemLink)
            Me.Item = item
            Me.Link = link
        End Sub
    End Class

    ' Keeps Object's ToString: the program compares it with the type's full name.
    Public Class BarItem
        Private _enabled As Boolean = True
        Friend Manager As BarManager
        Friend OwnerItem As BarSubItem
        Friend Button As ToolStripItem
        Public Property Caption As String = ""
        Public Property Id As Integer
        Public Property ImageIndex As Integer = -1
        Public Property Name As String = ""
        Public Property Tag As Object
        Public Event ItemClick As ItemClickEventHandler

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(ByVal value As Boolean)
                _enabled = value
                If Button IsNot Nothing Then Button.Enabled = value
            End Set
        End Property

        ' Raises the item's ItemClick, then its manager's.
        Public Sub PerformClick()
            Dim e As New ItemClickEventArgs(Me, New BarItemLink(Me, OwnerItem))
            RaiseEvent ItemClick(Me, e)
            If Manager IsNot Nothing Then Manager.OnItemClick(e)
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    Public Class BarSubItem
        Inherits BarItem
        Friend ReadOnly Items As New List(Of BarItem)

        Public Sub AddItem(ByVal item As BarItem)
            item.OwnerItem = Me
            If Manager IsNot Nothing Then Manager.Items.Add(item)
            Items.Add(item)
        End Sub
    End Class

    Public Class BarItems
        Inherits Collection(Of BarItem)
        Private ReadOnly owner As BarManager
        Public Sub New(ByVal owner As BarManager)
            Me.owner = owner
        End Sub
        Public Sub AddRange(ByVal items() As BarItem)
            For Each item As BarItem In items
                Add(item)
            Next
        End Sub
        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As BarItem)
            item.Manager = owner
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    Public Class LinkPersistInfo
        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property BeginGroup As Boolean
        Public Sub New(ByVal item As BarItem, Optional ByVal beginGroup As Boolean = False)
            Me.Item = item
            Me.BeginGroup = beginGroup
        End Sub
    End Class

    Public Class BarOptions
        Public Property AllowQuickCustomization As Boolean
        Public Property DrawDragBorder As Boolean
        Public Property MultiLine As Boolean
        Public Property UseWholeRow As Boolean
    End Class

    Public Class Bar
        Public Property BarName As String
        Public Property DockCol As Integer
        Public Property DockRow As Integer
        Public Property DockStyle As BarDockStyle
        Public Property Text As String
        Public ReadOnly Property LinksPersistInfo As New List(Of LinkPersistInfo)
        Public ReadOnly Property OptionsBar As New BarOptions
    End Class

    Public Class BarDockControl
        Inherits Panel
    End Class

    ' Shows the main menu bar's links as a toolbar in the top dock control.
    Public Class BarManager
        Inherits Component
        Implements ISupportInitialize
        Public ReadOnly Property Bars As New List(Of Bar)
        Public ReadOnly Property Items As BarItems
        Public ReadOnly Property DockControls As New List(Of BarDockControl)
        Public Property Form As Control
        Public Property Images As ImageList
        Public Property MainMenu As Bar
        Public Property MaxItemId As Integer
        Public Event ItemClick As ItemClickEventHandler

        Public Sub New(ByVal container As IContainer)
            Items = New BarItems(Me)
            container.Add(Me)
        End Sub

        Friend Sub OnItemClick(ByVal e As ItemClickEventArgs)
            RaiseEvent ItemClick(Me, e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ''' <summary>
        ''' Builds the toolbar once, from MainMenu's links only. Other bars, the bar options, dock
        ''' rows and columns are ignored, and links or captions changed afterwards never show.
        ''' DevExpress, by contrast, draws every bar and keeps it in step with its items.
        ''' </summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Dim top As BarDockControl = DockControls.Find(Function(d) d.Dock = DockStyle.Top)
            If MainMenu Is Nothing OrElse top Is Nothing Then Exit Sub
            Dim strip As New ToolStrip With {.Dock = DockStyle.Fill, .GripStyle = ToolStripGripStyle.Hidden, .ImageList = Images}
            If Images IsNot Nothing Then strip.ImageScalingSize = Images.ImageSize
            For Each info As LinkPersistInfo In MainMenu.LinksPersistInfo
                Dim item As BarItem = info.Item
                If info.BeginGroup Then strip.Items.Add(New ToolStripSeparator())
                ' A BarSubItem on the main menu becomes a plain button that raises ItemClick,
                ' whereas in DevExpress it opens its submenu.
                Dim button As New ToolStripButton(item.Caption) With {.ImageIndex = item.ImageIndex, .Enabled = item.Enabled, .Name = item.Name}
                AddHandler button.Click, Sub() item.PerformClick()
                item.Button = button
                strip.Items.Add(button)
            Next
            top.Controls.Add(strip)
        End Sub
    End Class

    Public Class MenuAppearance
        Public ReadOnly Property MenuCaption As New AppearanceObject
    End Class

    ' Shows its items as a context menu; each BarSubItem is a submenu of the items added to it.
    Public Class PopupMenu
        Inherits Component
        Public Property Manager As BarManager
        ''' <summary>
        ''' ShowCaption and MenuAppearance are stored but ignored, so this stub never draws a
        ''' caption, unlike DevExpress's PopupMenu with ShowCaption set.
        ''' </summary>
        Public Property ShowCaption As Boolean
        Public ReadOnly Property MenuAppearance As New MenuAppearance
        Public ReadOnly Property ItemLinks As New List(Of BarItem)

        Public Sub AddItem(ByVal item As BarItem)
            If Manager IsNot Nothing Then Manager.Items.Add(item)
            ItemLinks.Add(item)
        End Sub

        Public Sub ShowPopup(ByVal position As Point)
            Dim menu As New ContextMenuStrip()
            For Each item As BarItem In ItemLinks
                menu.Items.Add(MenuItemFor(item))
            Next
            menu.Show(position)
        End Sub

        Private Function MenuItemFor(ByVal item As BarItem) As ToolStripMenuItem
            Dim menuItem As New ToolStripMenuItem(item.Caption) With {.Enabled = item.Enabled}
            Dim subItem As BarSubItem = TryCast(item, BarSubItem)
            If subItem Is Nothing Then
                AddHandler menuItem.Click, Sub() item.PerformClick()
            Else
                For Each child As BarItem In subItem.Items
                    menuItem.DropDownItems.Add(MenuItemFor(child))
                Next
            End If
            Return menuItem
        End Function
    End Class
End Namespace
