Imports System.Data.SqlClient

Namespace QUAVAREL.VV.DB
''' <summary>
''' Holds the program's connection. OpenConnection starts a transaction that Run_Procedure joins
''' until CloseConnection commits or rolls it back.
''' </summary>
Public Class clsConnectionProvider
    Public scoDBConnection As New SqlConnection
    Private m_transaction As SqlTransaction

    Public Sub OpenConnection()
        If scoDBConnection.State <> ConnectionState.Open Then scoDBConnection.Open()
        m_transaction = scoDBConnection.BeginTransaction()
    End Sub

    Public Sub CloseConnection(ByVal commit As Boolean)
        If Not m_transaction Is Nothing Then
            If commit Then m_transaction.Commit() Else m_transaction.Rollback()
            m_transaction = Nothing
        End If
        scoDBConnection.Close()
    End Sub

    ''' <summary>
    ''' Runs a stored procedure and returns its rows; a procedure without rows gives an empty table.
    ''' </summary>
    Public Function Run_Procedure(ByVal sProcedure As String, ByVal ParamArray params() As SqlParameter) As DataTable
        Dim scmd As New SqlCommand(sProcedure, scoDBConnection, m_transaction)
        Dim sdap As New SqlDataAdapter(scmd)
        Dim sdt As New DataTable
        scmd.CommandType = CommandType.StoredProcedure
        scmd.Parameters.AddRange(params)
        Try
            sdap.Fill(sdt)
            Return sdt
        Catch ex As Exception
            Throw New Exception("clsConnectionProvider::" & sProcedure & "::Error occured." & ex.Message, ex)
        Finally
            scmd.Dispose()
            sdap.Dispose()
        End Try
    End Function
End Class
End Namespace
