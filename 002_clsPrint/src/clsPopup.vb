''' <summary>
''' Holds one popup menu entry as flat values. The serial number, identifiers, ShortcutOrButton,
''' display order and ShiftMask are integers, and the form, tag, captions and shortcut key are
''' strings. Each property only reads or writes its private field, so the class enforces no relation
''' between fields, such as between ShortcutKey and ShiftMask, and keeps any value assigned.
''' </summary>
Public Class clsPopup

#Region " Constructors  "

    ''' <summary>
    ''' The empty constructor leaves all String fields as Nothing and all Integer fields, including
    ''' ShiftMask, at 0.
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
    ''' Caption1 is a String separate from MenuCaption; both start as Nothing, and neither is filled
    ''' from the other.
    ''' </summary>
    Private _Caption1 As String
    ''' <summary>
    ''' ShortcutOrButton is a plain Integer that is not limited to particular codes, so any value,
    ''' including a negative one, is stored unchanged.
    ''' </summary>
    Private _ShortcutOrButton As Integer
    ''' <summary>
    ''' DisplayOrder is an Integer here, as in clsButton, so values copied from the Decimal
    ''' DisplayOrder in clsMenuChild lose their fractional part. VB rounds halves to even, so 0.5
    ''' becomes 0.
    ''' </summary>
    Private _DisplayOrder As Integer
    Private _ShortcutKey As String
    Private _ShiftMask As Integer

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


    Public Property Caption1() As String
        Get
            Return _Caption1
        End Get
        Set(ByVal Value As String)
            _Caption1 = Value
        End Set
    End Property


    Public Property ShortcutOrButton() As Integer
        Get
            Return _ShortcutOrButton
        End Get
        Set(ByVal Value As Integer)
            _ShortcutOrButton = Value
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


    Public Property ShortcutKey() As String
        Get
            Return _ShortcutKey
        End Get
        Set(ByVal Value As String)
            _ShortcutKey = Value
        End Set
    End Property


    Public Property ShiftMask() As Integer
        Get
            Return _ShiftMask
        End Get
        Set(ByVal Value As Integer)
            _ShiftMask = Value
        End Set
    End Property

#End Region

End Class
