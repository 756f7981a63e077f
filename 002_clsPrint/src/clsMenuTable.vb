''' <summary>
''' Holds one menu table row that combines values also found in the other menu classes. Captions,
''' heading, cell image, form, shortcut, query and image name are strings; identifiers, display
''' order and grouping are integers; MoveCursor is a Boolean. Every property is a plain get and set
''' over its private field, so no value is checked, converted or derived, and instances share no
''' state.
''' </summary>
Public Class clsMenuTable

#Region " Constructors  "

    ''' <summary>
    ''' The empty constructor gives Nothing for all String properties, 0 for the Integer ones and
    ''' False for MoveCursor.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

#Region " Public Member Variables  "

    Private _RowHeading As String
    ''' <summary>
    ''' CellImage and Imagename are separate String fields, so setting one leaves the other
    ''' unchanged.
    ''' </summary>
    Private _CellImage As String
    Private _MenuCaption As String
    Private _ChildMenuID As Integer
    Private _MenuID As Integer
    Private _ParentMenuID As Integer
    Private _FormName As String
    Private _FormTag As String
    ''' <summary>
    ''' MoveCursor is Boolean here while clsMenuChild stores an Integer. Assigning that Integer
    ''' gives True for any nonzero value such as 2, and converting True back to an Integer yields -1
    ''' rather than 1.
    ''' </summary>
    Private _MoveCursor As Boolean
    Private _ShortcutKey As String
    ''' <summary>
    ''' DisplayOrder is an Integer, so a Decimal order from clsMenuChild must be narrowed when
    ''' copied. VB rounds halves to even, so 1.5 becomes 2.
    ''' </summary>
    Private _DisplayOrder As Integer
    Private _Grouping As Integer
    ''' <summary>
    ''' Query holds whatever text is assigned; nothing in this class runs or checks it.
    ''' </summary>
    Private _Query As String
    Private _Imagename As String

#End Region

#Region " Public Properties  "

    Public Property RowHeading() As String
        Get
            Return _RowHeading
        End Get
        Set(ByVal Value As String)
            _RowHeading = Value
        End Set
    End Property


    Public Property CellImage() As String
        Get
            Return _CellImage
        End Get
        Set(ByVal Value As String)
            _CellImage = Value
        End Set
    End Property


    Public Property MenuCaption() As String
        Get
            Return _MenuCaption
        End Get
        Set(ByVal Value As String)
            _MenuCaption = Value
        End Set
    End Property


    Public Property ChildMenuID() As Integer
        Get
            Return _ChildMenuID
        End Get
        Set(ByVal Value As Integer)
            _ChildMenuID = Value
        End Set
    End Property


    Public Property MenuID() As Integer
        Get
            Return _MenuID
        End Get
        Set(ByVal Value As Integer)
            _MenuID = Value
        End Set
    End Property


    Public Property ParentMenuID() As Integer
        Get
            Return _ParentMenuID
        End Get
        Set(ByVal Value As Integer)
            _ParentMenuID = Value
        End Set
    End Property


    Public Property FormName() As String
        Get
            Return _FormName
        End Get
        Set(ByVal Value As String)
            _FormName = Value
        End Set
    End Property


    Public Property FormTag() As String
        Get
            Return _FormTag
        End Get
        Set(ByVal Value As String)
            _FormTag = Value
        End Set
    End Property


    Public Property MoveCursor() As Boolean
        Get
            Return _MoveCursor
        End Get
        Set(ByVal Value As Boolean)
            _MoveCursor = Value
        End Set
    End Property


    Public Property ShortcutKey() As String
        Get
            Return _ShortcutKey
        End Get
        Set(ByVal Value As String)
            _ShortcutKey = Value
        End Set
    End Property


    Public Property DisplayOrder() As Integer
        Get
            Return _DisplayOrder
        End Get
        Set(ByVal Value As Integer)
            _DisplayOrder = Value
        End Set
    End Property


    Public Property Grouping() As Integer
        Get
            Return _Grouping
        End Get
        Set(ByVal Value As Integer)
            _Grouping = Value
        End Set
    End Property


    Public Property Query() As String
        Get
            Return _Query
        End Get
        Set(ByVal Value As String)
            _Query = Value
        End Set
    End Property


    Public Property Imagename() As String
        Get
            Return _Imagename
        End Get
        Set(ByVal Value As String)
            _Imagename = Value
        End Set
    End Property

#End Region

End Class
