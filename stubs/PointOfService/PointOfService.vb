' Stand-in for POS for .NET (Microsoft.PointOfService): the cash drawer and line display devices.
' The devices that exist are named in a settings file, one "Type,LogicalName" a line (for example
' "CashDrawer,Drawer1"; blank lines and lines starting with # are skipped): the file named by the
' POS_DEVICES_CONFIG environment variable, else PosDevices.config in the program's directory.
' Each call a device gets is appended as one line to the log file: POS_DEVICES_LOG, else PosDevices.log
' in the program's directory.
Namespace Microsoft.PointOfService

    Public NotInheritable Class DeviceType
        Public Const CashDrawer As String = "CashDrawer"
    End Class

    Public Enum ControlState
        Closed
        Idle
    End Enum

    Public Class DeviceInfo
        Public ReadOnly Property Type As String
        Public ReadOnly Property LogicalName As String

        Friend Sub New(type As String, logicalName As String)
            Me.Type = type
            Me.LogicalName = logicalName
        End Sub
    End Class

    Public Class PosExplorer

        ''' <summary>The named device of that type from the settings file, or Nothing when there is none.</summary>
        Public Function GetDevice(type As String, logicalName As String) As DeviceInfo
            Dim file = If(Environment.GetEnvironmentVariable("POS_DEVICES_CONFIG"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PosDevices.config"))
            If Not IO.File.Exists(file) Then Return Nothing
            For Each line In IO.File.ReadAllLines(file)
                Dim parts = line.Trim().Split({","c}, 2)
                If parts.Length = 2 AndAlso Not parts(0).StartsWith("#") AndAlso
                   String.Equals(parts(0).Trim(), type, StringComparison.OrdinalIgnoreCase) AndAlso
                   String.Equals(parts(1).Trim(), logicalName, StringComparison.OrdinalIgnoreCase) Then
                    Return New DeviceInfo(parts(0).Trim(), parts(1).Trim())
                End If
            Next
            Return Nothing
        End Function

        Public Function CreateInstance(device As DeviceInfo) As PosCommon
            Select Case device.Type.ToLowerInvariant()
                Case "cashdrawer" : Return New CashDrawer(device)
                Case "linedisplay" : Return New LineDisplay(device)
            End Select
            Throw New ArgumentException("Device type not supported: " & device.Type)
        End Function
    End Class

    ''' <summary>Open, claim, enable and close, each written to the log.</summary>
    Public MustInherit Class PosCommon
        Private ReadOnly device As DeviceInfo
        Private isOpen, enabled As Boolean
        Private Shared ReadOnly logLock As New Object

        Protected Sub New(device As DeviceInfo)
            Me.device = device
        End Sub

        Public ReadOnly Property Claimed As Boolean

        Public ReadOnly Property State As ControlState
            Get
                Return If(isOpen, ControlState.Idle, ControlState.Closed)
            End Get
        End Property

        Public Sub Open()
            Log("Open")
            isOpen = True
        End Sub

        Public Sub Claim(timeout As Integer)
            Log("Claim " & timeout)
            If Not isOpen Then Throw New InvalidOperationException("Failed to claim the device: it is not open")
            _Claimed = True
        End Sub

        ''' <summary>A device is enabled only while it is claimed.</summary>
        Public Property DeviceEnabled As Boolean
            Get
                Return enabled
            End Get
            Set(value As Boolean)
                Log("DeviceEnabled " & value)
                If value AndAlso Not Claimed Then Throw New InvalidOperationException("Failed to set property DeviceEnabled: the device is not claimed")
                enabled = value
            End Set
        End Property

        Public Sub Close()
            Log("Close")
            isOpen = False
            _Claimed = False
            enabled = False
        End Sub

        Protected Sub Log(text As String)
            Dim file = If(Environment.GetEnvironmentVariable("POS_DEVICES_LOG"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PosDevices.log"))
            SyncLock logLock
                IO.File.AppendAllText(file, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & device.Type & " " & device.LogicalName & ": " & text & Environment.NewLine)
            End SyncLock
        End Sub
    End Class

    Public Class CashDrawer
        Inherits PosCommon

        Friend Sub New(device As DeviceInfo)
            MyBase.New(device)
        End Sub

        Public Sub OpenDrawer()
            Log("OpenDrawer")
        End Sub
    End Class

    Public Class LineDisplay
        Inherits PosCommon

        Friend Sub New(device As DeviceInfo)
            MyBase.New(device)
        End Sub

        Private rate As Integer
        Public Property BlinkRate As Integer
            Get
                Return rate
            End Get
            Set(value As Integer)
                Log("BlinkRate " & value)
                rate = value
            End Set
        End Property

        Public Sub ClearText()
            Log("ClearText")
        End Sub
    End Class

End Namespace
