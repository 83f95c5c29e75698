' Stand-in for the xArch tool: its open documents are the files or URLs named on its command line.
Public Class Tool
    Implements IxADLComponent

    Private urls As String()
    Private ReadOnly connector As New CxADLConnectorClass With {.LocalPort = 3333, .RemoteHost = "localhost", .RemotePort = 4444}

    Shared Sub Main(args As String())
        Start(args)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Shared Function Start(urls As String()) As IxADLConnector
        Dim tool As New Tool With {.urls = urls}
        tool.connector.Attach(tool)
        tool.connector.Start()
        Return tool.connector
    End Function

    Public Property Name As String Implements IxADLComponent.Name

    Public Sub HandleMessage(message As CxADLMessage) Implements IxADLComponent.HandleMessage
        Select Case message.GetParameter("Event")
            Case "getOpenxArchURLs"
                Dim answer As New CxADLMessageClass
                For i = 0 To urls.Length - 1
                    answer.AddParameter("URL" & i, urls(i))
                Next
                connector.SendMessageA(Me, answer)
            Case "parseFromURL"
                Dim url = message.GetParameter("URL")
                Try
                    Dim doc As New Xml.XmlDocument
                    doc.Load(url)
                    Console.WriteLine($"parsed {url}: {doc.DocumentElement.Name}, {doc.GetElementsByTagName("*").Count} elements")
                Catch e As Exception
                    Console.WriteLine($"cannot parse {url}: {e.Message}")
                End Try
        End Select
    End Sub
End Class
