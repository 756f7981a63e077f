''' <summary>
''' Holds one menu button's settings as plain values: four strings for captions and a form, and four
''' integers for order and menu identifiers. Every property reads or writes its own private field
''' directly, with no validation, events or shared state. Callers may fill the properties in any
''' order, and any value, including negative or repeated IDs, is kept as given.
''' </summary>
Public Class clsButton

#Region " Constructors  "

    ''' <summary>
    ''' The empty constructor leaves the string fields as Nothing and the integer fields at 0 until
    ''' a caller sets them.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

#Region " Public Member Variables  "

    Private _MenuCaption As String
    Private _Caption1 As String
    Private _FormName As String
    Private _FormTag As String
    Private _DisplayOrder As Integer
    Private _MenuID As Integer
    Private _ParentMenuID As Integer
    Private _ChildMenuID As Integer

#End Region

#Region " Public Properties  "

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


    Public Property DisplayOrder() As Integer
        Get
            Return _DisplayOrder
        End Get
        Set(ByVal Value As Integer)
            _DisplayOrder = Value
        End Set
    End Property


    ''' <summary>
    ''' MenuID, ParentMenuID and ChildMenuID are independent Integers here, and nothing checks that
    ''' they match another object's IDs.
    ''' </summary>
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


    Public Property ChildMenuID() As Integer
        Get
            Return _ChildMenuID
        End Get
        Set(ByVal Value As Integer)
            _ChildMenuID = Value
        End Set
    End Property

#End Region

End Class
