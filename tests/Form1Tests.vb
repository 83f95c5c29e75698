Public Class Form1Tests

    ' Shows Form1 and clicks its buttons in turn, as a user would.
    Private Shared Sub Click(ParamArray buttons As String())
        Using form As New Form1
            form.Show()
            For Each button In buttons
                DirectCast(form.Controls(button), Windows.Forms.Button).PerformClick()
            Next
        End Using
    End Sub

    ' Clicks with the tool open on two documents; gives its output, with the first one as "first".
    Private Shared Function ToolOutput(ParamArray buttons As String()) As String
        Dim output As New IO.StringWriter
        Console.SetOut(output)
        Dim docs = {IO.Path.GetTempFileName(), IO.Path.GetTempFileName()}
        IO.File.WriteAllText(docs(0), "<arch><component/></arch>")
        IO.File.WriteAllText(docs(1), "<other/>")
        Dim tool = XArchTool.Tool.Start(docs)
        Try
            Click(buttons)
            Threading.SpinWait.SpinUntil(Function() Split(output.ToString(), vbLf).Length > buttons.Count(Function(b) b = "Button1"), 5000)
            Return output.ToString().Replace(docs(0), "first").Trim()
        Finally
            tool.Stop()
        End Try
    End Function

    <Fact>
    Public Sub Button2BeforeButton1DoesNothing()
        Click("Button2")
    End Sub

    <Fact>
    Public Sub Button1MakesTheToolParseTheFirstDocumentAgainAfterButton2()
        Dim line = "parsed first: arch, 2 elements"
        Assert.Equal({line, line}, Split(ToolOutput("Button1", "Button2", "Button1", "Button2"), vbLf))
    End Sub
End Class
