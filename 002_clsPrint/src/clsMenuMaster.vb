''' <summary>
''' Holds one menu record as two strings for name and caption and three integers for serial number,
''' ID and grouping. The properties store and return their fields unchanged, with no validation.
''' </summary>
Public Class clsMenuMaster

#Region " Constructors  "

    ''' <summary>
    ''' The empty constructor leaves MenuName and MenuCaption as Nothing and the integer fields at
    ''' 0.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

#Region " Public Member Variables  "

    Private _SerialNumber As Integer
    Private _MenuID As Integer
    Private _MenuName As String
    Private _MenuCaption As String
    Private _Grouping As Integer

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


    Public Property MenuID() As Integer
        Get
            Return _MenuID
        End Get
        Set(ByVal Value As Integer)
            _MenuID = Value
        End Set
    End Property


    Public Property MenuName() As String
        Get
            Return _MenuName
        End Get
        Set(ByVal Value As String)
            _MenuName = Value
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


    ''' <summary>
    ''' Grouping is an Integer with no range check, and clsMenuTable carries a Grouping field of the
    ''' same type.
    ''' </summary>
    Public Property Grouping() As Integer
        Get
            Return _Grouping
        End Get
        Set(ByVal Value As Integer)
            _Grouping = Value
        End Set
    End Property

#End Region

End Class
