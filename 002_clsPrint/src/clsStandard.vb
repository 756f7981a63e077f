' CloseCommandHandler lets a print preview control route its commands here: it claims every
' command but acts only on ClosePreview, closing the shared form mdlStandard.frmPrev. LogType
' numbers three log categories.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports C1.Win.C1FlexGrid
Imports Microsoft.Win32
Imports DevExpress.Utils
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Control
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraBars
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports clsPrint.IxrinixService
Imports System.ServiceModel.Channels
Imports System.ServiceModel
Public Class CloseCommandHandler
    ''' <summary>
    ''' Returning True for every command means all of them reach HandleCommand.
    ''' </summary>
    Public Function CanHandleCommand(ByVal Command As PrintingSystemCommand, ByVal printControl As PrintControl) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Handled is never assigned here, so it keeps whatever value the control passed in.
    ''' </summary>
    Public Sub HandleCommand(ByVal Command As PrintingSystemCommand, ByVal args() As Object, ByVal printControl As PrintControl, ByRef Handled As Boolean)
        If Command = PrintingSystemCommand.ClosePreview Then
            mdlStandard.frmPrev.Close()
        End If
    End Sub
End Class

Public Enum LogType As Integer
    Errors = 0
    Message = 1
    Syncs = 2
End Enum
