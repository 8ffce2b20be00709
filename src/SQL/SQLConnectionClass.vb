Imports System.Data.SqlClient
Namespace SQL
''' <summary>
''' Wraps one SqlConnection that OpenConnection creates and opens and CloseConnection closes; a
''' failed open stores the exception message in ErrorHandling and returns False instead of throwing.
''' </summary>
Public Class SQLConnectionClass
    Public SqlConnection As SqlConnection
    Public ErrorHandling As String

    'Establish connection with the database
    Function OpenConnection(ConnectionString) As Boolean

        Try
            ' Appends a connect timeout of 999 seconds to whatever string the caller passes.
            Me.SqlConnection = New System.Data.SqlClient.SqlConnection() With {.ConnectionString = ConnectionString & ";Connect TimeOut=999"}
            SqlConnection.Open()
            Return True
        Catch exception As Exception
            ErrorHandling = exception.Message
            If SqlConnection IsNot Nothing Then SqlConnection.Close()
            Return False
        End Try

    End Function

    'Close connection with the database
    Public Sub CloseConnection()
        SqlConnection.Close()
    End Sub

End Class
End Namespace
