<Collection("stack")>
Public Class SiePdvWebTests
    ReadOnly Stack As Stack
    ' A name of this test's own, so that no report left by an earlier run can pass for this one.
    ReadOnly Branch As String = "CENTRO" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(stack As Stack)
        Me.Stack = stack
        ' Each branch's aUrl is its own SQL Server; nothing answers on 127.0.0.2.
        stack.Branches("BDPdv", {"001", Branch, "127.0.0.1", "uno"}, {"002", "SUR", "127.0.0.2", "dos"})
        stack.Licence("1", "0", Date.Today)
    End Sub

    <Fact>
    Public Sub OpeningThePage_WithAnAuthorizedLicence_ShowsTodayAndTheBranches()
        Dim page = Stack.Open("SiePdvWeb")
        Assert.Contains("<span id=""Label3"">" & Stack.Today() & "</span>", page)
        Assert.Equal({"001  " & Branch, "002  SUR"}, Stack.Options(page))
    End Sub

    ''' <summary>
    ''' The three rows are: not authorized; authorized but dated yesterday; demo and dated
    ''' yesterday.
    ''' </summary>
    <Theory>
    <InlineData("0", "0", 0, "Reportes Web no autorizados...")>
    <InlineData("1", "0", -1, "La licencia expiró...")>
    <InlineData("1", "1", -1, "La licencia Demo expiró...")>
    Public Sub OpeningThePage_WithoutAValidLicence_SaysWhyAndListsNoBranch(authorized As String, demo As String, days As Integer, message As String)
        Stack.Licence(authorized, demo, Date.Today.AddDays(days))
        Dim page = Stack.Open("SiePdvWeb")
        Assert.Equal(message, Stack.Message(page))
        Assert.Empty(Stack.Options(page))
    End Sub

    <Fact>
    Public Sub OpeningThePage_WithNoBranches_SaysSo()
        Stack.Branches("BDPdv")
        Assert.Equal("No existen sucursales...", Stack.Message(Stack.Open("SiePdvWeb")))
    End Sub

    <Fact>
    Public Sub ReportButtons_WithTheRightPassword_AnswerTheirReportsPdf()
        For Each report In {"11 AltoMovPluPorCantidad", "27 VentasDelDia"}
            ' Substring(0, 2) takes the button number, so "11 AltoMovPluPorCantidad" presses btn11
            ' and expects "(Reporte 11 AltoMovPluPorCantidad)".
            Using answer = Stack.Press("SiePdvWeb", "btn" & report.Substring(0, 2), "uno")
                Assert.Equal("application/pdf", answer.Content.Headers.ContentType.MediaType, ignoreCase:=True)
                Dim pdf = answer.Content.ReadAsStringAsync().Result
                Assert.StartsWith("%PDF", pdf)
                Assert.Contains("(Reporte " & report & ")", pdf)
                Assert.Contains("(Sucursal: " & Branch & ")", pdf)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub AReport_WhileOtherUsersTypeWrongPasswords_IsStillItsOwn()
        ' The refused clicks press btn11 with password dos on the first branch. The report must
        ' still name its own branch and none taken from those requests.
        Using answer = Stack.PressWhileOthersAreRefused("SiePdvWeb", "btn27", "uno", "btn11", "dos")
            Assert.Contains("(Sucursal: " & Branch & ")", answer.Content.ReadAsStringAsync().Result)
        End Using
    End Sub

    <Fact>
    Public Sub AWrongPassword_IsRefused_AndOnBtn17WithItsAlert()
        Dim page = Stack.Press("SiePdvWeb", "btn17", "dos").Content.ReadAsStringAsync().Result
        Assert.Equal("Contraseña inválida...", Stack.Message(page))
        Assert.Contains("alert('Contraseña inválida...');", page)
    End Sub

    <Fact>
    Public Sub ABranchWhoseServerDoesNotAnswer_GivesNoConnection()
        ' Dos is SUR's own password, so the check passes and the message comes from the failed
        ' connection.
        Assert.Equal("No hay conexión con Servidor...", Stack.Message(Stack.Press("SiePdvWeb", "btn11", "dos", "002  SUR").Content.ReadAsStringAsync().Result))
    End Sub
End Class
