' Stand-in for the DevExpress utility, editor and look-and-feel types the printing code uses (wait dialog,
' image collection, super tool tip, appearance and header drawing, XtraForm): plain Windows Forms and GDI+.
Namespace DevExpress.Utils

    ''' <summary>A plain form captioned with the message; the stand-in does not show it.</summary>
    Public Class WaitDialogForm
        Inherits Form
        Public Sub New(caption As String)
            Text = caption
        End Sub
    End Class

    Public Class ImageCollection
        Public ReadOnly Property Images As New List(Of Image)
    End Class

    Public Class SuperToolTip
        Public ReadOnly Property Items As New ToolTipItemCollection
    End Class

    ''' <summary>The tool tip's lines, title first.</summary>
    Public Class ToolTipItemCollection
        Inherits List(Of String)
        Public Sub AddTitle(text As String)
            Add(text)
        End Sub
    End Class

    Public Class AppearanceObject
        Public Property BackColor As Color = SystemColors.Control
        Public Property ForeColor As Color = SystemColors.ControlText
        Public Property Font As Font = SystemFonts.DefaultFont
        Public Property GradientMode As Drawing2D.LinearGradientMode

        Public Sub DrawString(cache As DevExpress.Utils.Drawing.GraphicsCache, text As String, bounds As Rectangle)
            Using brush As New SolidBrush(ForeColor)
                cache.Graphics.DrawString(text, Font, brush, bounds)
            End Using
        End Sub
    End Class

End Namespace

Namespace DevExpress.Utils.Drawing

    Public Class GraphicsCache
        Public ReadOnly Property Graphics As Graphics
        Public Sub New(graphics As Graphics)
            Me.Graphics = graphics
        End Sub

        Public Function GetGradientBrush(bounds As Rectangle, color1 As Color, color2 As Color, mode As Drawing2D.LinearGradientMode) As Brush
            Return New Drawing2D.LinearGradientBrush(bounds, color1, color2, mode)
        End Function
    End Class

    Public Class ObjectInfoArgs
    End Class

    Public Class HeaderObjectInfoArgs
        Inherits ObjectInfoArgs
        Public Property Caption As String
        Public Property CaptionRect As Rectangle
        Public ReadOnly Property InnerElements As New List(Of DrawElementInfo)
    End Class

    ''' <summary>The sort glyph drawn inside a column header.</summary>
    Public Class SortedShapeObjectInfoArgs
        Inherits ObjectInfoArgs
    End Class

    Public Class DrawElementInfo
        Public ReadOnly Property ElementPainter As ObjectPainter
        Public ReadOnly Property ElementInfo As ObjectInfoArgs
        Public Sub New(painter As ObjectPainter, info As ObjectInfoArgs)
            ElementPainter = painter
            ElementInfo = info
        End Sub
    End Class

    ''' <summary>Header inner elements are marks only; the stand-in draws nothing for them.</summary>
    Public Class ObjectPainter
        Public Shared Sub DrawObject(cache As GraphicsCache, painter As ObjectPainter, info As ObjectInfoArgs)
        End Sub
    End Class

End Namespace

Namespace DevExpress.LookAndFeel

    Public Class UserLookAndFeel
        Public Property UseFlatStyle As Boolean
        Public Sub SetFlatStyle()
            UseFlatStyle = True
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    Public Class XtraForm
        Inherits Form
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel
    End Class

End Namespace
