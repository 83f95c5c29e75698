' On the first button, this form replaces any running connector with a new one on local port 4444
' to localhost port 3333, attaches a local component, asks for the open URLs and requests a parse
' of the first. The second button detaches and stops it. Both handlers share the connector and
' component fields, so the second button does nothing until the first has run.
Imports xADLConnector

Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    <STAThread()> Shared Sub Main()
        Application.Run(New Form1)
    End Sub

    Private connector As IxADLConnector
    Private c As IxADLComponent

    ' not important, just a handy way to create a new architecture to test
    ' X-ArchE parsing
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Stopping the earlier connector keeps a repeated click from leaving it running beside the
        ' new one.
        If connector IsNot Nothing Then connector.Stop()
        connector = New CxADLConnectorClass
        c = New SC

        connector.Name = "VisioConnector"
        connector.LocalPort = 4444
        connector.RemoteHost = "localhost"
        connector.RemotePort = 3333
        connector.Attach(c)
        connector.Start()

        Dim msg As CxADLMessage = New CxADLMessageClass()
        msg.AddParameter("Event", "getOpenxArchURLs")
        Dim ret As IxADLMessage = connector.SendAndReceive(c, msg)

        ' The array has slots 0 and 1, but only slot 0 is filled: with i = 0, Format(i) gives "0",
        ' so the reply's "URL0" parameter is read.
        Dim urls(1) As String
        Dim i As Integer
        i = 0
        urls(i) = ret.GetParameter("URL" & Format(i))

        Dim msg_to_send As CxADLMessage = New CxADLMessageClass()

        msg_to_send.AddParameter("Event", "parseFromURL")
        msg_to_send.AddParameter("URL", urls(i))

        connector.SendMessageA(c, msg_to_send)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If connector Is Nothing Then
            Return
        End If
        connector.Detach(c)
        connector.Stop()
        ' Clearing the field makes later clicks of this button return early until the first button
        ' builds a new connector.
        connector = Nothing
    End Sub

    Private Class SC
        Implements IxADLComponent

        Public Sub HandleMessage(ByVal message As xADLConnector.CxADLMessage) Implements xADLConnector.IxADLComponent.HandleMessage
            Dim _Event As String
            _Event = message.GetParameter("Event")
        End Sub

        Public Property Name() As String Implements xADLConnector.IxADLComponent.Name
            Get
                Return "Aha"
            End Get
            Set(ByVal Value As String)

            End Set
        End Property

    End Class
End Class
