''' <summary>
''' Carries one child menu entry as a flat set of values: integer identifiers and cursor setting, a
''' Decimal display order, and strings for form, tag, caption, shortcut, heading, query and image
''' name. Each property passes straight through to its private field, so the object does no checking
''' and keeps whatever a caller assigns.
''' </summary>
Public Class clsMenuChild

#Region " Constructors  "

    ''' <summary>
    ''' Because the constructor is empty, a new instance has Nothing in every String property, 0 in
    ''' the Integer ones and 0D in DisplayOrder. Reading FormName.Length before assigning FormName
    ''' therefore throws NullReferenceException.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

#Region " Public Member Variables  "

    Private _SerialNumber As Integer
    Private _ParentMenuID As Integer
    Private _MenuID As Integer
    Private _ChildMenuID As Integer
    Private _FormName As String
    Private _FormTag As String
    Private _MenuCaption As String
    ''' <summary>
    ''' MoveCursor is an Integer here but a Boolean in clsMenuTable. Converting between them in VB
    ''' maps any nonzero value to True and maps True back to -1, so a stored 1 comes back as -1
    ''' after a round trip.
    ''' </summary>
    Private _MoveCursor As Integer
    ''' <summary>
    ''' DisplayOrder is Decimal here, unlike the Integer DisplayOrder in clsButton, clsMenuTable and
    ''' clsPopup. Copying it into those classes narrows the value, and VB rounds halves to even, so
    ''' 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Private _DisplayOrder As Decimal
    Private _ShortcutKey As String
    Private _RowHeading As String
    Private _Query As String
    Private _ImageName As String

#End Region

#Region " Public Properties  "

    Public Property SerialNumber() As Integer
        Get
            Return _SerialNumber
        End Get
        Set(ByVal Value As Integer)
            _SerialNumber = Value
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


    Public Property MenuID() As Integer
        Get
            Return _MenuID
        End Get
        Set(ByVal Value As Integer)
            _MenuID = Value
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


    Public Property MenuCaption() As String
        Get
            Return _MenuCaption
        End Get
        Set(ByVal Value As String)
            _MenuCaption = Value
        End Set
    End Property


    Public Property MoveCursor() As Integer
        Get
            Return _MoveCursor
        End Get
        Set(ByVal Value As Integer)
            _MoveCursor = Value
        End Set
    End Property


    Public Property DisplayOrder() As Decimal
        Get
            Return _DisplayOrder
        End Get
        Set(ByVal Value As Decimal)
            _DisplayOrder = Value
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


    Public Property RowHeading() As String
        Get
            Return _RowHeading
        End Get
        Set(ByVal Value As String)
            _RowHeading = Value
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


    Public Property ImageName() As String
        Get
            Return _ImageName
        End Get
        Set(ByVal Value As String)
            _ImageName = Value
        End Set
    End Property

#End Region

End Class
