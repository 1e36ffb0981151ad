Option Strict On
Option Explicit On

Imports System.Data.SqlClient

' The registration table's connection that clsActivator.ValidateRegistration uses (from the
' vendor's NBSCRegistration support project, not shipped): reads the whole table and writes its
' added rows back, over SqlClient. clsActivator imports NBSCRegistration.clsDataConnection, so the
' class sits in the namespace of that name.
Namespace Global.NBSCRegistration.clsDataConnection

    Public Class clsDataConnection
        Private ReadOnly msConnStr As String

        Public Sub New(ByVal ServerName As String)
            ' The same placeholder login form as the program's own database layer (DbSetup).
            msConnStr = "Data Source=" & ServerName & "; uid = '<user>'; pwd = '<password>';"
        End Sub

        Public Sub New(ByVal ServerName As String, ByVal ConnStr As String)
            msConnStr = ConnStr
        End Sub

        Private Function Adapter(ByVal DatabaseName As String, ByVal TableName As String) As SqlDataAdapter
            Dim csb As New SqlConnectionStringBuilder(msConnStr)
            csb.InitialCatalog = DatabaseName
            Return New SqlDataAdapter("SELECT * FROM [" & TableName & "]", New SqlConnection(csb.ConnectionString))
        End Function

        ' Fills dt with the whole table; "Success" or the error text.
        Public Function GetDb(ByVal dt As DataTable, ByVal DatabaseName As String, ByVal TableName As String) As String
            Try
                Using da As SqlDataAdapter = Adapter(DatabaseName, TableName)
                    da.Fill(dt)
                End Using
                Return "Success"
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ' Writes the rows added to dt into the table; "Success" or the error text.
        Public Function UpdateDb(ByVal dt As DataTable, ByVal DatabaseName As String, ByVal TableName As String) As String
            Try
                Using da As SqlDataAdapter = Adapter(DatabaseName, TableName)
                    Dim cb As New SqlCommandBuilder(da)
                    da.InsertCommand = cb.GetInsertCommand()
                    da.Update(dt)
                End Using
                Return "Success"
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function
    End Class

End Namespace
