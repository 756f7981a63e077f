' Stand-in for the data service behind IxrinixService.Service1Client: runs the client's SQL on SQL Server
' (here the SQL Server stand-in) through System.Data.SqlClient; a failed statement comes back in Message.
Public Class Service
    Implements IService1

    Private Shared ReadOnly ConnectionString As String = ConfigurationManager.AppSettings("ConnectionString")

    ' The DataSet goes back as Printing.DeCompressDataSet reads it: BinaryFormatter inside GZip.
    Public Function ExecuteDataset(ByRef Message As Object, sCommandText As String, iTimeOut As Integer) As Byte() Implements IService1.ExecuteDataset
        Message = ""
        Try
            Dim ds As New DataSet
            Using cn As New SqlConnection(ConnectionString), cmd As New SqlCommand(sCommandText, cn) With {.CommandTimeout = iTimeOut}
                Call New SqlDataAdapter(cmd).Fill(ds)
            End Using
            Using ms As New MemoryStream
                Using gz As New GZipStream(ms, CompressionMode.Compress)
                    Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(gz, ds)
                End Using
                Return ms.ToArray()
            End Using
        Catch ex As Exception
            Message = ex.Message
            Return Nothing
        End Try
    End Function

    ' With bCompress the SQL arrives as mdlStandard.CompressData makes it: UTF-8 text inside GZip.
    Public Function ExecuteNonQuery(ByRef Message As Object, sCommandText As String, iTimeOut As Integer, CompressData() As Byte, bCompress As Boolean) As Integer Implements IService1.ExecuteNonQuery
        Message = ""
        Try
            If bCompress Then
                Using reader As New StreamReader(New GZipStream(New MemoryStream(CompressData), CompressionMode.Decompress), Text.Encoding.UTF8)
                    sCommandText = reader.ReadToEnd()
                End Using
            End If
            Using cn As New SqlConnection(ConnectionString), cmd As New SqlCommand(sCommandText, cn) With {.CommandTimeout = iTimeOut}
                cn.Open()
                Return cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Message = ex.Message
            Return 0
        End Try
    End Function

    ' Applies the <Sql> change set of clsXmlUtility.AddXmlFor*: Insert and Update elements hold one child per
    ' column (sent as parameters) and Update/Delete a Where; sql elements hold a statement. All or nothing.
    Public Function InsertUpdateDelete(ByRef xElement As XElement, ByRef output1 As Object, ByRef Message As Object, UserID As Integer, _ApplicayionType As Integer, _AllowEntryInDemo As Boolean, _Userrights_Add As Integer, _Userrights_Modify As Integer,
                                       _Userrights_Delete As Integer, _DigitAfterDecimalRateAndAmount As Integer, bExportData As Boolean, iMLDataType As String, iCreateLocationID As Integer, iModifyLocationID As Integer,
                                       iForOrToLocationID As Integer, iFromLocationID As Integer, strReturnKey As String, bFromOutside As Boolean, bSecurutyCheck As Boolean, bValidateXML As Boolean, iTimeOut As Integer, iCheckNoOfTime As Integer,
                                       IncomingVersion As String, IncomingHash As String, RemoteInsert As Boolean, CheckForDuplication As Boolean, bSeedData As Boolean, CompressData As Byte(), bCompress As Boolean, iPriority As Integer, strConnectionString As String) As Boolean Implements IService1.InsertUpdateDelete
        output1 = 0
        Message = ""
        Try
            Using cn As New SqlConnection(ConnectionString)
                cn.Open()
                Dim tr = cn.BeginTransaction()
                Try
                    For Each e In xElement.Elements()
                        Dim table = e.Attribute("Table")?.Value
                        Dim where = e.Elements().FirstOrDefault(Function(c) c.Name.LocalName.ToLower() = "where")?.Value
                        Dim columns = e.Elements().Where(Function(c) c.Name.LocalName.ToLower() <> "where").ToList()
                        Dim names = columns.Select(Function(c) c.Name.LocalName)
                        Dim sql As String
                        Select Case e.Name.LocalName.ToLower()
                            Case "insert" : sql = "insert into " & table & "(" & String.Join(",", names) & ") values (" & String.Join(",", names.Select(Function(c) "@" & c)) & ")"
                            Case "update" : sql = "UPDATE " & table & " set " & String.Join(",", names.Select(Function(c) c & "=@" & c)) & " where " & where
                            Case "delete" : sql = "delete from " & table & " WHERE " & where
                            Case "sql" : sql = e.Value
                            Case Else : Continue For
                        End Select
                        Using cmd As New SqlCommand(sql, cn, tr) With {.CommandTimeout = iTimeOut}
                            For Each c In columns
                                cmd.Parameters.AddWithValue("@" & c.Name.LocalName, c.Value)
                            Next
                            cmd.ExecuteNonQuery()
                        End Using
                    Next
                    tr.Commit()
                Catch
                    tr.Rollback()
                    Throw
                End Try
                Return True
            End Using
        Catch ex As Exception
            Message = ex.Message
            Return False
        End Try
    End Function

End Class
