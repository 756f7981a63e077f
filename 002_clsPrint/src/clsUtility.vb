Imports System.Data.SqlClient
Public Class clsUtility

#Region "[private members]"

    ''' <summary>
    ''' Private, so the class is never instantiated and only the shared helpers are used.
    ''' </summary>
    Private Sub New()
    End Sub
    
#End Region

#Region "[public members]"
    'Adds the output parameter to the Sql Parameter list
    Public Shared Sub AddOutputParameter(ByVal list As List(Of SqlParameter), ByVal sParmName As String)
        Dim oParam As New SqlParameter
        oParam.ParameterName = sParmName
        oParam.Direction = ParameterDirection.Output
        ' With no SqlDbType set, assigning 0 makes SqlClient infer an Int type.
        oParam.Value = 0
        list.Add(oParam)
    End Sub
    ''' <summary>
    ''' Chosen for non-String names; the converted name must match the procedure's parameter
    ''' exactly.
    ''' </summary>
    Public Shared Sub AddOutputParameter(ByVal list As List(Of SqlParameter), ByVal sParmName As Object)
        Dim oParam As New SqlParameter
        oParam.ParameterName = CStr(sParmName)
        oParam.Direction = ParameterDirection.Output
        oParam.Value = 0
        list.Add(oParam)
    End Sub
    'Adds the output parameter to the Sql Parameter list
    Public Shared Sub AddOutputParameter(ByVal list As List(Of SqlParameter), ByVal sParmName As String, ByVal dbType As SqlDbType)
        Dim oParam As New SqlParameter
        oParam.ParameterName = sParmName
        oParam.Direction = ParameterDirection.Output
        oParam.SqlDbType = dbType
        list.Add(oParam)
    End Sub

    'Adds the output parameter to the Sql Parameter list
    Public Shared Sub AddOutputParameter(ByVal list As List(Of SqlParameter), ByVal sParmName As String, ByVal iSize As Integer)
        Dim oParam As New SqlParameter
        oParam.ParameterName = sParmName
        oParam.Direction = ParameterDirection.Output
        ' The empty string makes the inferred type text; Size caps what comes back, so 50 allows
        ' up to 50 characters.
        oParam.Value = ""
        oParam.Size = iSize
        list.Add(oParam)
    End Sub


    'Adds the input parameter to the Sql Parameter list
    Public Shared Sub AddInputParameter(ByVal list As List(Of SqlParameter), ByVal sParmName As String, ByVal sParmValue As Object)
        ' A parameter whose Value is Nothing is not sent, so the procedure would report it as
        ' missing; DBNull.Value sends SQL NULL instead.
        If sParmValue Is Nothing Then sParmValue = DBNull.Value
        list.Add(New SqlParameter(sParmName, sParmValue))
    End Sub
#End Region

End Class
