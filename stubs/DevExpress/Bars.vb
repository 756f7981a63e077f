' Stand-in for the DevExpress bars library (BarManager, bars, bar items and their links): items and
' links are kept as data; nothing is drawn.
Namespace DevExpress.XtraBars

    Public Enum BarItemCaptionAlignment
        Left
        Right
        Top
        Bottom
    End Enum

    Public Enum BarItemPaintStyle
        Standard
        Caption
        CaptionGlyph
    End Enum

    Public Class BarManager
        Inherits System.ComponentModel.Component

        Public Property Form As System.Windows.Forms.Control
        Public ReadOnly Property MainMenu As New Bar
        Public Property Images As Object = New DevExpress.Utils.ImageCollection
    End Class

    Public Class Bar
        Public Property Visible As Boolean = True
        Public ReadOnly Property ItemLinks As New BarItemLinkCollection
    End Class

    Public Class ItemClickEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    Public Class BarItem
        Public ReadOnly Property Manager As BarManager
        Public Property Caption As String
        Public Property Description As String
        Public Property ImageIndex As Integer = -1
        Public Property CaptionAlignment As BarItemCaptionAlignment
        Public Property PaintStyle As BarItemPaintStyle
        Public Property SuperTip As DevExpress.Utils.SuperToolTip
        ''' <summary>The links that show this item on bars.</summary>
        Public ReadOnly Property Links As New List(Of BarItemLink)

        ''' <summary>
        ''' Nothing in this stub raises ItemClick, whereas DevExpress raises it when a link of the
        ''' item is clicked.
        ''' </summary>
        Public Event ItemClick As ItemClickEventHandler

        Public Sub New(manager As BarManager, caption As String)
            Me.Manager = manager
            Me.Caption = caption
        End Sub

        Public ReadOnly Property Images As Object
            Get
                Return Manager.Images
            End Get
        End Property
    End Class

    Public Class BarLargeButtonItem
        Inherits BarItem
        Public Sub New(manager As BarManager, caption As String)
            MyBase.New(manager, caption)
        End Sub
    End Class

    Public Class BarItemLink
        Public ReadOnly Property Item As BarItem
        Friend Sub New(item As BarItem)
            Me.Item = item
        End Sub
        Public ReadOnly Property Caption As String
            Get
                Return Item.Caption
            End Get
        End Property
    End Class

    Public Class BarItemLinkCollection
        Private ReadOnly links As New List(Of BarItemLink)

        Default Public ReadOnly Property Item(index As Integer) As BarItemLink
            Get
                Return links(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return links.Count
            End Get
        End Property

        Public Function Add(item As BarItem) As BarItemLink
            Return Insert(links.Count, item)
        End Function

        ''' <summary>Inserts a link to the item in front of the given link.</summary>
        Public Function Insert(beforeLink As BarItemLink, item As BarItem) As BarItemLink
            Return Insert(links.IndexOf(beforeLink), item)
        End Function

        Public Function Insert(index As Integer, item As BarItem) As BarItemLink
            Dim link As New BarItemLink(item)
            links.Insert(index, link)
            item.Links.Add(link)
            Return link
        End Function

        Public Sub Remove(link As BarItemLink)
            links.Remove(link)
            link.Item.Links.Remove(link)
        End Sub
    End Class

End Namespace
