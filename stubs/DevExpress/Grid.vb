' Stand-in for the DevExpress grid types the header drawing helper takes (GridView with its appearances,
' GridColumn, ColumnHeaderCustomDrawEventArgs).
Namespace DevExpress.XtraGrid.Columns

    Public Class GridColumn
        Public ReadOnly Property AppearanceHeader As New DevExpress.Utils.AppearanceObject
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Class GridView
        Public ReadOnly Property Appearance As New GridViewAppearances
    End Class

    Public Class GridViewAppearances
        Public ReadOnly Property FixedLine As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property HeaderPanel As New DevExpress.Utils.AppearanceObject
    End Class

    ''' <summary>The arguments of a column header's custom draw: where and with what the header is drawn.</summary>
    Public Class ColumnHeaderCustomDrawEventArgs
        Inherits EventArgs

        Public ReadOnly Property Cache As DevExpress.Utils.Drawing.GraphicsCache
        Public ReadOnly Property Column As DevExpress.XtraGrid.Columns.GridColumn
        Public ReadOnly Property Info As DevExpress.Utils.Drawing.ObjectInfoArgs
        Public ReadOnly Property Bounds As Rectangle
        ''' <summary>
        ''' Appearance is a fresh default object in this stub, not linked to Column.AppearanceHeader
        ''' or the view's HeaderPanel, unlike DevExpress, where it holds the header's painting
        ''' appearance.
        ''' </summary>
        Public ReadOnly Property Appearance As New DevExpress.Utils.AppearanceObject
        Public Property Handled As Boolean

        Public Sub New(cache As DevExpress.Utils.Drawing.GraphicsCache, column As DevExpress.XtraGrid.Columns.GridColumn, info As DevExpress.Utils.Drawing.ObjectInfoArgs, bounds As Rectangle)
            Me.Cache = cache
            Me.Column = column
            Me.Info = info
            Me.Bounds = bounds
        End Sub

        Public ReadOnly Property Graphics As Graphics
            Get
                Return Cache.Graphics
            End Get
        End Property
    End Class

End Namespace
