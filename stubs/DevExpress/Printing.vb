' Stand-in for the DevExpress printing library (PrintingSystem, export options, PrintControl and the
' preview's PrintBarManager): the printing system carries the report's rows, the print control lists them.
Namespace DevExpress.XtraPrinting

    Public Enum PrintingSystemCommand
        None = 0
        ClosePreview = 1
    End Enum

    Public Enum ExportOptionKind
        None = 0
    End Enum

    ''' <summary>Holds the document a report created: its rows.</summary>
    Public Class PrintingSystem
        Public Property ShowPrintStatusDialog As Boolean = True
        Public ReadOnly Property Document As New DataTable

        Public Event DocumentChanged As EventHandler

        ''' <summary>A new table for each document: a view bound to the old one is rebound on DocumentChanged.</summary>
        Friend Sub SetDocument(rows As DataTable)
            _Document = rows.Copy()
            RaiseEvent DocumentChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ExportOptions
        Public ReadOnly Property PrintPreview As New PrintPreviewExportOptions

        ''' <summary>Export options dialogs are not shown by the stand-in.</summary>
        Public Sub SetOptionVisibility(kind As ExportOptionKind, visible As Boolean)
        End Sub
    End Class

    Public Class PrintPreviewExportOptions
        Public Property ShowOptionsBeforeExport As Boolean
    End Class

End Namespace

Namespace DevExpress.XtraPrinting.Control

    ''' <summary>Shows the rows of the document its printing system holds.</summary>
    Public Class PrintControl
        Inherits DataGridView

        Private printingSys As DevExpress.XtraPrinting.PrintingSystem

        Public Sub New()
            Me.ReadOnly = True
            AllowUserToAddRows = False
        End Sub

        Public Property PrintingSystem As DevExpress.XtraPrinting.PrintingSystem
            Get
                Return printingSys
            End Get
            Set(value As DevExpress.XtraPrinting.PrintingSystem)
                If printingSys IsNot Nothing Then RemoveHandler printingSys.DocumentChanged, AddressOf ShowDocument
                printingSys = value
                If printingSys IsNot Nothing Then AddHandler printingSys.DocumentChanged, AddressOf ShowDocument
                ShowDocument(Me, EventArgs.Empty)
            End Set
        End Property

        Private Sub ShowDocument(sender As Object, e As EventArgs)
            DataSource = Nothing
            If printingSys IsNot Nothing Then DataSource = printingSys.Document
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraPrinting.Preview

    ''' <summary>The preview's bar manager: PreviewBar holds one item per printing command once links are created.</summary>
    Public Class PrintBarManager
        Inherits DevExpress.XtraBars.BarManager

        Public Property PrintControl As DevExpress.XtraPrinting.Control.PrintControl
        Public ReadOnly Property PreviewBar As New DevExpress.XtraBars.Bar
        Private ReadOnly commandItems As New Dictionary(Of DevExpress.XtraPrinting.PrintingSystemCommand, DevExpress.XtraBars.BarItem)

        Public Sub ForceLinkCreate()
            For Each command As DevExpress.XtraPrinting.PrintingSystemCommand In [Enum].GetValues(GetType(DevExpress.XtraPrinting.PrintingSystemCommand))
                If command <> DevExpress.XtraPrinting.PrintingSystemCommand.None Then GetBarItemByCommand(command)
            Next
        End Sub

        ''' <summary>The command's item, created with a link at the end of PreviewBar the first time it is asked for.</summary>
        Public Function GetBarItemByCommand(command As DevExpress.XtraPrinting.PrintingSystemCommand) As DevExpress.XtraBars.BarItem
            Dim item As DevExpress.XtraBars.BarItem = Nothing
            If Not commandItems.TryGetValue(command, item) Then
                item = New DevExpress.XtraBars.BarItem(Me, command.ToString())
                commandItems(command) = item
                PreviewBar.ItemLinks.Add(item)
            End If
            Return item
        End Function
    End Class

End Namespace
