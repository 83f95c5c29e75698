' Stand-in for the xADLConnector library: a message is sent over TCP as "name<TAB>value" lines.

Public Interface IxADLMessage
    Sub AddParameter(name As String, value As String)
    Function GetParameter(name As String) As String
End Interface

Public Interface CxADLMessage
    Inherits IxADLMessage
End Interface

Public Interface IxADLComponent
    Property Name As String
    Sub HandleMessage(message As CxADLMessage)
End Interface

Public Interface IxADLConnector
    Property Name As String
    Property LocalPort As Integer
    Property RemoteHost As String
    Property RemotePort As Integer
    Sub Attach(component As IxADLComponent)
    Sub Detach(component As IxADLComponent)
    Sub Start()
    Sub [Stop]()
    Sub SendMessageA(sender As IxADLComponent, message As IxADLMessage)
    Function SendAndReceive(sender As IxADLComponent, message As IxADLMessage) As IxADLMessage
End Interface

Public Class CxADLMessageClass
    Inherits Dictionary(Of String, String)
    Implements CxADLMessage

    Public Sub AddParameter(name As String, value As String) Implements IxADLMessage.AddParameter
        Me(name) = value
    End Sub

    Public Function GetParameter(name As String) As String Implements IxADLMessage.GetParameter
        Return If(ContainsKey(name), Me(name), Nothing)
    End Function
End Class

Public Class CxADLConnectorClass
    Implements IxADLConnector

    Public Property Name As String Implements IxADLConnector.Name
    Public Property LocalPort As Integer Implements IxADLConnector.LocalPort
    Public Property RemoteHost As String Implements IxADLConnector.RemoteHost
    Public Property RemotePort As Integer Implements IxADLConnector.RemotePort

    Private ReadOnly components As New List(Of IxADLComponent)
    Private listener As Net.Sockets.TcpListener
    ' Set by SendAndReceive to take the next message that arrives.
    Private reply As TaskCompletionSource(Of IxADLMessage)

    Public Sub Attach(component As IxADLComponent) Implements IxADLConnector.Attach
        components.Add(component)
    End Sub

    Public Sub Detach(component As IxADLComponent) Implements IxADLConnector.Detach
        components.Remove(component)
    End Sub

    Public Sub Start() Implements IxADLConnector.Start
        listener = New Net.Sockets.TcpListener(Net.IPAddress.Any, LocalPort)
        listener.Start()
        Task.Run(AddressOf Listen)
    End Sub

    Public Sub [Stop]() Implements IxADLConnector.Stop
        listener.Stop()
    End Sub

    ' Ends when Stop closes the port.
    Private Sub Listen()
        Do
            Dim message As New CxADLMessageClass
            Using client = listener.AcceptTcpClient(), reader As New IO.StreamReader(client.GetStream())
                For Each line In Split(reader.ReadToEnd(), vbLf)
                    Dim pair = Split(line, vbTab, 2)
                    If pair.Length = 2 Then message.AddParameter(pair(0), pair(1))
                Next
            End Using
            If reply Is Nothing OrElse Not reply.TrySetResult(message) Then
                For Each component In components.ToArray()
                    component.HandleMessage(message)
                Next
            End If
        Loop
    End Sub

    Public Sub SendMessageA(sender As IxADLComponent, message As IxADLMessage) Implements IxADLConnector.SendMessageA
        Using client As New Net.Sockets.TcpClient(RemoteHost, RemotePort), writer As New IO.StreamWriter(client.GetStream())
            For Each p In DirectCast(message, CxADLMessageClass)
                writer.Write(p.Key & vbTab & p.Value & vbLf)
            Next
        End Using
    End Sub

    Public Function SendAndReceive(sender As IxADLComponent, message As IxADLMessage) As IxADLMessage Implements IxADLConnector.SendAndReceive
        reply = New TaskCompletionSource(Of IxADLMessage)
        Dim waiting = reply.Task
        SendMessageA(sender, message)
        Return If(waiting.Wait(5000), waiting.Result, Nothing)
    End Function
End Class
