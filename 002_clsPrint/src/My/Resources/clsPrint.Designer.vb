Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class clsPrint

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("clsPrint.clsPrint", GetType(clsPrint).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property AccessDenied() As String
            Get
                Return ResourceManager.GetString("AccessDenied", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ContactAdmin() As String
            Get
                Return ResourceManager.GetString("ContactAdmin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CustStatement() As String
            Get
                Return ResourceManager.GetString("CustStatement", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorCashDrawer() As String
            Get
                Return ResourceManager.GetString("ErrorCashDrawer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorPrinterConnection() As String
            Get
                Return ResourceManager.GetString("ErrorPrinterConnection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorPrintig() As String
            Get
                Return ResourceManager.GetString("ErrorPrintig", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Errors() As String
            Get
                Return ResourceManager.GetString("Errors", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FormatFileMissing() As String
            Get
                Return ResourceManager.GetString("FormatFileMissing", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Information() As String
            Get
                Return ResourceManager.GetString("Information", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InvalidPath() As String
            Get
                Return ResourceManager.GetString("InvalidPath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoDevicefound() As String
            Get
                Return ResourceManager.GetString("NoDevicefound", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoRePrint() As String
            Get
                Return ResourceManager.GetString("NoRePrint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PleaseCheckDeviceName() As String
            Get
                Return ResourceManager.GetString("PleaseCheckDeviceName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PrintPreview() As String
            Get
                Return ResourceManager.GetString("PrintPreview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SyveRioGenerated() As String
            Get
                Return ResourceManager.GetString("SyveRioGenerated", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ServerBusy() As String
            Get
                Return ResourceManager.GetString("ServerBusy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ServerError() As String
            Get
                Return ResourceManager.GetString("ServerError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Trustworthy() As String
            Get
                Return ResourceManager.GetString("Trustworthy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnsafeDatabase() As String
            Get
                Return ResourceManager.GetString("UnsafeDatabase", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
