Imports System.Net.Http
Imports System.Threading.Tasks
Imports Microsoft.Win32
Imports System.Text

''' <summary>
''' Sends this machine's detected public IP, with a machine name plus local timestamp label, as JSON
''' to a function URL and key taken from settings. It returns the response body on success and
''' throws with the status code, reason and body otherwise.
''' </summary>
Public Class UpdateIpToAzureFirewallModule
    Public Shared Async Function UpdateFirewallAsync() As Task(Of String)

        ' Local time down to seconds, so the label differs on each call a second or more apart;
        ' the same label goes in both the body and a header.
        Dim machineName As String = Environment.MachineName _
                                    & "_" & DateTime.Now.ToString("yyyy-MM-dd_HHmmss")

        Dim publicIp As String = Await WorkingModule.GetPublicIpAsync()
        ' A null or blank IP stops the method before any request is sent.
        If String.IsNullOrWhiteSpace(publicIp) Then
            Throw New Exception("Could not detect public IP.")
        End If

        Dim functionUrl As String = My.Settings.FirewallFunctionUrl
        Dim functionKey As String = My.Settings.FirewallFunctionKey

        Dim payload As String = "{""clientIp"":""" & publicIp & """,""machineName"":""" & machineName & """}"

        Using client As New HttpClient()
            ' Azure Functions reads the access key from the x-functions-key header.
            client.DefaultRequestHeaders.Add("x-functions-key", functionKey)
            client.DefaultRequestHeaders.Add("x-machine-name", machineName)

            Using content As New StringContent(payload, Encoding.UTF8, "application/json")
                Dim response As HttpResponseMessage = Await client.PostAsync(functionUrl, content)

                ' The body is read before the status check so that a failure message can include
                ' it.
                Dim Result As String = Await response.Content.ReadAsStringAsync()

                If Not response.IsSuccessStatusCode Then
                    Throw New Exception(String.Format("Function call failed: {0} {1}",
                                      CInt(response.StatusCode), response.ReasonPhrase) _
                                      & vbCrLf & Result)
                End If

                Return Result
            End Using
        End Using
    End Function
End Class
