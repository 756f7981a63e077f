Public Class ColumnNameValue
	''' <summary>
	''' Every string field starts as String.Empty, so properties for values a constructor did not
	''' set return an empty string; the start and end dates are the exception and stay Nothing
	''' unless the voucher constructor sets them.
	''' </summary>
	Private sColumnName As String = String.Empty
	Private sColumnValue As String = String.Empty
	Private sColumnUserData As String = String.Empty
	Private sPrefix As String = String.Empty
	Private sSuffix As String = String.Empty
	Private bFKey As Boolean = False
	Private bGenVchNumber As Boolean = False
	Private bGenerateID As Boolean = False
	''' <summary>
	''' Holds the voucher ID as text: the voucher constructor stores CStr of an Integer here and
	''' VoucherID converts it back.
	''' </summary>
	Private iVoucherID As String = String.Empty
	''' <summary>
	''' Keeps the Date default of 1/1/0001 unless the voucher constructor sets it.
	''' </summary>
	Private dtVoucherDate As Date
	Private strYMD As String = String.Empty
       Private iNoOfChar As Integer
       Private iBase As Integer
       Private dtStartDate As String
       Private dtEndDate As String

	''' <summary>
	''' Builds a plain name and value pair, flagged as a foreign key or not; prefix, suffix and user
	''' data stay empty.
	''' </summary>
	Sub New(ByVal sColName As String, ByVal sColValue As String, ByVal bIsFKey As Boolean)
		sColumnName = sColName
		sColumnValue = sColValue
		bFKey = bIsFKey
	End Sub

       Sub New(ByVal sColName As String, ByVal sColValue As String, ByVal bIsFKey As Boolean, ByVal strPrefix As String, ByVal strSuffix As String)
           sColumnName = sColName
           sColumnValue = sColValue
           bFKey = bIsFKey
           sPrefix = strPrefix
           sSuffix = strSuffix
       End Sub

       Sub New(ByVal sColName As String, ByVal sColValue As String)
           sColumnName = sColName
           sColumnValue = sColValue
       End Sub

	''' <summary>
	''' A String third argument selects this overload, while a Boolean third argument selects the
	''' foreign-key overload.
	''' </summary>
	Sub New(ByVal sColName As String, ByVal sColValue As String, ByVal sUserData As String)
		sColumnName = sColName
           sColumnValue = sColValue
           sColumnUserData = sUserData
       End Sub

       ''' <summary>
       ''' Describes a column whose value is produced as a voucher number, so the column value
       ''' starts empty.
       ''' </summary>
       Sub New(ByVal sColName As String, ByVal bGenerateVchNumber As Boolean, ByVal iVchID As Integer, ByVal dtVchDate As Date _
               , ByVal strVchYMD As String, ByVal dtStartDt As String, ByVal dtEndDt As String)
           sColumnName = sColName
           sColumnValue = ""
           bGenVchNumber = bGenerateVchNumber
           iVoucherID = CStr(iVchID)
           dtVoucherDate = dtVchDate
           strYMD = strVchYMD
           dtStartDate = dtStartDt
           dtEndDate = dtEndDt
       End Sub

	''' <summary>
	''' Takes the same length and base as the three-argument overload below but also sets
	''' GenerateID; the column value keeps its empty initializer.
	''' </summary>
	Sub New(ByVal sColName As String, ByVal iNoOfCharacter As Integer, ByVal bGenID As Boolean, ByVal iNumberBase As Integer)
		sColumnName = sColName
           bGenerateID = bGenID
           iNoOfChar = iNoOfCharacter
           iBase = iNumberBase
       End Sub

       ''' <summary>
       ''' GenerateID stays False with this overload.
       ''' </summary>
       Sub New(ByVal sColName As String, ByVal iNoOfCharacter As Integer, ByVal iNumberBase As Integer)
           sColumnName = sColName
           sColumnValue = ""
           iNoOfChar = iNoOfCharacter
           iBase = iNumberBase
       End Sub

       Public ReadOnly Property ColumnName() As String
           Get
               Return sColumnName
           End Get
       End Property

       Public ReadOnly Property ColumnValue() As String
           Get
               Return sColumnValue
           End Get
       End Property

	Public ReadOnly Property ColumnUserData() As String
		Get
			Return sColumnUserData
		End Get
	End Property

       Public ReadOnly Property FKey() As Boolean
           Get
               Return bFKey
           End Get
       End Property

	Public ReadOnly Property GenerateVchNumber() As Boolean
		Get
			Return bGenVchNumber
		End Get
	End Property

	''' <summary>
	''' CBool parses the stored text, so "True" or "1" gives True and "0" gives False; on an object
	''' not built by the voucher constructor the text is empty and CBool throws
	''' InvalidCastException.
	''' </summary>
	Public ReadOnly Property VoucherYMD() As Boolean
		Get
			Return CBool(strYMD)
		End Get
	End Property

	Public ReadOnly Property GenerateID() As Boolean
		Get
			Return bGenerateID
		End Get
	End Property

	''' <summary>
	''' CInt parses the text back, so an ID of 42 stored as "42" returns 42; when the text is empty,
	''' CInt throws InvalidCastException.
	''' </summary>
	Public ReadOnly Property VoucherID() As Integer
		Get
			Return CInt(iVoucherID)
		End Get
       End Property

       Public ReadOnly Property VoucherDate() As Date
           Get
               Return dtVoucherDate
           End Get
       End Property

       ''' <summary>
       ''' Returns the text exactly as it was passed in; no date parsing happens here.
       ''' </summary>
       Public ReadOnly Property StartDate() As String
           Get
               Return dtStartDate
           End Get
       End Property

       Public ReadOnly Property EndDate() As String
           Get
               Return dtEndDate
           End Get
       End Property

       Public ReadOnly Property NoOfChar() As Integer
           Get
               Return iNoOfChar
           End Get
       End Property
       ''' <summary>
       ''' Only the two overloads that take a number base set this; otherwise it is zero.
       ''' </summary>
       Public ReadOnly Property Base() As Integer
           Get
               Return iBase
           End Get
       End Property
       Public ReadOnly Property Prefix() As String
           Get
               Return sPrefix
           End Get
       End Property
       Public ReadOnly Property Suffix() As String
           Get
               Return sSuffix
           End Get

       End Property
   End Class
