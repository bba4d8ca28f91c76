''' <summary>
''' Drives the SieArgWeb page over HTTP against the shared running stack. Before each test, the
''' constructor resets BDLoc's branch table to CENTRO, whose password is uno, and NORTE, whose
''' password is dos. Each test then opens the page or presses a button and checks the page, its
''' message label or the PDF that comes back.
''' </summary>
<Collection("stack")>
Public Class SieArgWebTests
    ReadOnly Stack As Stack

    Public Sub New(stack As Stack)
        Me.Stack = stack
        ' The second branch's host runs no report server.
        stack.Branches("BDLoc", {"001", "CENTRO", "http://127.0.0.1:9151", "uno"}, {"002", "NORTE", "http://127.0.0.2:9151", "dos"})
    End Sub

    <Fact>
    Public Sub OpeningThePage_ShowsTodayAndTheBranchesInOrder()
        Dim page = Stack.Open("SieArgWeb")
        Assert.Contains("<span id=""Label3"">" & Stack.Today() & "</span>", page)
        ' Options reads the option texts in page order, with each branch's code and name joined by
        ' two spaces.
        Assert.Equal({"001  CENTRO", "002  NORTE"}, Stack.Options(page))
    End Sub

    <Fact>
    Public Sub ReportButtons_WithTheRightPassword_AnswerTheirReportsPdf()
        For Each code In {"01", "07"}
            Using answer = Stack.Press("SieArgWeb", "btn" & code, "uno")
                Assert.Equal("application/pdf", answer.Content.Headers.ContentType.MediaType, ignoreCase:=True)
                Dim pdf = answer.Content.ReadAsStringAsync().Result
                Assert.StartsWith("%PDF", pdf)
                ' PDF writes literal text strings inside parentheses, so the report title is
                ' matched together with them.
                Assert.Contains("(Reporte " & code & ")", pdf)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub AReport_WhileOtherUsersTypeWrongPasswords_IsStillShown()
        Using answer = Stack.PressWhileOthersAreRefused("SieArgWeb", "btn01", "uno", "btn02", "dos")
            Assert.Contains("(Reporte 01)", answer.Content.ReadAsStringAsync().Result)
        End Using
    End Sub

    <Fact>
    Public Sub AWrongPassword_IsRefused()
        Assert.Equal("Contraseña inválida...", Stack.Message(Stack.Press("SieArgWeb", "btn01", "dos").Content.ReadAsStringAsync().Result))
    End Sub

    <Fact>
    Public Sub ABranchWithoutReportServer_GivesAConnectionError()
        ' Dos is NORTE's own password, so the check passes and the error comes from reaching its
        ' report server.
        Assert.Equal("Error de conexión...", Stack.Message(Stack.Press("SieArgWeb", "btn02", "dos", "002  NORTE").Content.ReadAsStringAsync().Result))
    End Sub
End Class
