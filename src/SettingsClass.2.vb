' Loads an export directory and a web address from the first row of ConfigTable whenever a
' SettingsClass is constructed, falling back to fixed defaults. The constructor calls
' LoadConfigFromDatabase, which reads each column through GetSafeOrdinal so that a missing column
' is skipped instead of failing.
Imports System.Data.Sql

Public Class SettingsClass

    Public Property ExportPDFDirectory As String
    Public Property WebAddress As String

    ' === ΚΕΝΤΡΙΚΟΣ ΚΩΔΙΚΑΣ ΦΟΡΤΩΣΗΣ ===
    Public Sub New()
        LoadConfigFromDatabase()
    End Sub

    Private Sub LoadConfigFromDatabase()
        Try
            Using conn As New SqlClient.SqlConnection(My.Settings.VehicleStatsConnectionString)
                Dim sql As String = "SELECT TOP 1 * FROM [dbo].[ConfigTable]"

                Using cmd As New SqlClient.SqlCommand(sql, conn)
                    conn.Open()

                    Using reader = cmd.ExecuteReader()
                        ' With no row, a missing column or a NULL value, the property stays
                        ' Nothing and is filled by the default check below.
                        If reader.Read() Then
                            Dim ordPdf As Integer = GetSafeOrdinal(reader, "ExportPDFDirectory")
                            Dim ordUrl As Integer = GetSafeOrdinal(reader, "WebAddress")

                            If ordPdf >= 0 AndAlso Not reader.IsDBNull(ordPdf) Then
                                ExportPDFDirectory = reader.GetString(ordPdf)
                            End If

                            If ordUrl >= 0 AndAlso Not reader.IsDBNull(ordUrl) Then
                                WebAddress = reader.GetString(ordUrl)
                            End If
                        End If
                    End Using
                End Using
            End Using

            ' Defaults safety check
            If String.IsNullOrWhiteSpace(ExportPDFDirectory) Then
                ExportPDFDirectory = "C:\VehicleStats\ExportReports\"
            End If
            If String.IsNullOrWhiteSpace(WebAddress) Then
                WebAddress = "http://webtao.yme.gov.gr:16004/"
            End If

        Catch ex As Exception
            ' Any exception, even after one value was read, resets both properties to the
            ' defaults.
            ExportPDFDirectory = "C:\VehicleStats\ExportReports\"
            WebAddress = "http://webtao.yme.gov.gr:16004/"
        End Try
    End Sub


    ' Helper: ασφαλές GetOrdinal
    Private Function GetSafeOrdinal(r As Data.SqlClient.SqlDataReader, columnName As String) As Integer
        ' GetOrdinal throws IndexOutOfRangeException for an unknown column name; -1 signals this
        ' to callers, which test for >= 0.
        Try
            Return r.GetOrdinal(columnName)
        Catch ex As IndexOutOfRangeException
            Return -1
        End Try
    End Function


End Class
