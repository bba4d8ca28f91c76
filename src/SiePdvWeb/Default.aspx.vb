' Shows a web page that picks a branch, checks the branch password and streams back a PDF report
' that an external RepPdv.exe produces on disk. On first load the SQL Server name is read from
' Sierra\Url.txt and the parameter row is read. A license check then runs, and the branch list is
' loaded from vwSuc into the dropdown. Each report button re-points the connection to the selected
' branch's server through Asignar_Sucursal, rereads that server's parameters and compares
' passwords. It then runs the executable with the report code and sends back the resulting file.
' Variables not declared in the class, such as mDavSuc, mPathPdf and mstrPswSql, carry state from
' the first load to later postbacks.
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Public Class _Default
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Opened and closed by Leer_Prm only; cnnBDSuc below is used only by Exhibe_Suc, both with the
    ''' connection string in mstrCnnBDPdv.
    ''' </summary>
    Dim cnnBDPdv As New SqlConnection
    Dim cnnBDSuc As New SqlConnection
    Dim dapPdv As New SqlDataAdapter
    Dim cmdPdv As New SqlCommand
    Dim darPdv As SqlDataReader
    Dim dasPdv As New DataSet
    Dim strPdv As String
    Dim dapSuc As New SqlDataAdapter
    Dim cmdSuc As New SqlCommand
    Dim darSuc As SqlDataReader
    ''' <summary>
    ''' Branch rows from vwSuc, filled by Exhibe_Suc and copied to mDavSuc in Page_Load; it keeps
    ''' its initial value if the query fails.
    ''' </summary>
    Dim davSuc As New DataView
    Dim datSuc As New DataTable
    Dim dasSuc As New DataSet
    Dim strSuc As String
    Dim bolExiste As Boolean
    ''' <summary>
    ''' Row index into mDavSuc that Asignar_Variables reads; the loop in Page_Load and
    ''' Asignar_Sucursal set it before each call.
    ''' </summary>
    Dim intI As Integer
    ''' <summary>
    ''' The current branch row's key, description, server and password, as filled by
    ''' Asignar_Variables.
    ''' </summary>
    Dim strCve As String
    Dim strDes As String
    Dim strUrl As String
    Dim strPsw As String
    ' One request's branch server, password, error state and report: these hide Module1's members
    ' of the same names, which every other request would overwrite meanwhile.
    Dim mstrSvrSql, mPswCap, mstrCnnBDPdv, mImpSvr, strPDFname As String
    ''' <summary>
    ''' True from the start of Leer_Prm until a parameter row has been fully read, so it also stays
    ''' True when the server is unreachable.
    ''' </summary>
    Dim bolError As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Setup runs only on the first request, so a postback relies on mDavSuc, mPathPdf and
        ' mstrPswSql set by an earlier first load.
        If Not Page.IsPostBack Then
            strPathUrl = Server.MapPath("Sierra") & "\Url.txt"
            If File.Exists(strPathUrl) Then
                lblMsg.Visible = False
                lblMsg.Text = ""
                Leer_Url()
                ' The month uses the current culture's abbreviation, for example 05-Mar-2024 under
                ' an English culture.
                Label3.Text = Format(Today.Date, "dd-MMM-yyyy")

                mstrPswSql = "<sql-password>"
                ' Mid(CurDir(), 1, 2) keeps the drive and colon of the process's current
                ' directory, so "C:\inetsrv" gives C:\SierraDocs\Pdv\Pdf\Reps\.
                mPathPdf = Mid(CurDir(), 1, 2) & "\SierraDocs\Pdv\Pdf\Reps\"

                ' The connection string must be built before Leer_Prm opens it, and Leer_Prm must
                ' run first because Autorizar_Sistema tests the mSisDem, mSisAut and mdatFecOpe
                ' values it loads.
                Asignar_ConexionBD()

                Leer_Prm()

                Autorizar_Sistema()
                If Not bolAut Then
                    Exit Sub
                End If

                Exhibe_Suc()
                ' Postbacks start a new page instance with davSuc empty, so the rows are kept in
                ' mDavSuc for Asignar_Sucursal to read later.
                mDavSuc = davSuc
                If mDavSuc.Count > 0 Then
                    For intI = 0 To mDavSuc.Count - 1
                        Asignar_Variables()
                        ' Items are added in row order, so a dropdown index equals a row index in
                        ' mDavSuc as long as that view keeps the same rows in the same order.
                        DropDownList1.Items.Add(strCve & "  " & strDes)
                    Next

                    DropDownList1.SelectedIndex = 0

                    ' Points the connection to the first branch's server and rereads its
                    ' parameters; the resulting bolError is not shown on this load.
                    Asignar_Sucursal()
                Else
                    Beep()
                    lblMsg.Visible = True
                    lblMsg.Text = "No existen sucursales..."
                End If
            Else
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "No existe archivo Url.txt..."
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every report button follows the same steps, with bolError tested before the password so an
    ''' unreachable branch server reports a connection problem. The typed password is compared
    ''' untrimmed against the trimmed aPsw value.
    ''' </summary>
    Protected Sub btn11_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn11.Click
        Asignar_Sucursal()

        If Not bolError Then
            If mPswCap = strPsw Then
                bolError = False
                ' Report code 11; RepPdv.exe is expected to write 11_AltoMovPluPorCantidad.pdf
                ' into mPathPdf.
                procStart("11", "AltoMovPluPorCantidad")
            Else
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Contraseña inválida..."
            End If
        Else
            Beep()
            lblMsg.Visible = True
            lblMsg.Text = "No hay conexión con Servidor..."
        End If

    End Sub

    Protected Sub btn16_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn16.Click
        Asignar_Sucursal()

        If Not bolError Then
            If mPswCap = strPsw Then
                bolError = False
                ' Report code 16, read back as 16_CortesiasDescuentos.pdf.
                procStart("16", "CortesiasDescuentos")
            Else
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Contraseña inválida..."
            End If
        Else
            Beep()
            lblMsg.Visible = True
            lblMsg.Text = "No hay conexión con Servidor..."
        End If

    End Sub

    Protected Sub btn17_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn17.Click
        Asignar_Sucursal()

        If Not bolError Then
            If mPswCap = strPsw Then
                bolError = False
                ' Report code 17, read back as 17_Cancelaciones.pdf.
                procStart("17", "Cancelaciones")
            Else
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Contraseña inválida..."
                ' Only this button also shows a browser alert and tries to close the window when
                ' the password is wrong.
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "Salir", "alert('Contraseña inválida...');window.open('', '_self', '');window.close();", True)
            End If
        Else
            Beep()
            lblMsg.Visible = True
            lblMsg.Text = "No hay conexión con Servidor..."
        End If

    End Sub

    Protected Sub btn27_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn27.Click
        Asignar_Sucursal()

        If Not bolError Then
            If mPswCap = strPsw Then
                bolError = False
                ' Report code 27, read back as 27_VentasDelDia.pdf.
                procStart("27", "VentasDelDia")
            Else
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Contraseña inválida..."
            End If
        Else
            Beep()
            lblMsg.Visible = True
            lblMsg.Text = "No hay conexión con Servidor..."
        End If

    End Sub

    Protected Sub btn30_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn30.Click
        Asignar_Sucursal()

        If Not bolError Then
            If mPswCap = strPsw Then
                bolError = False
                ' Report code 30, read back as 30_EstadisticaDeVentas.pdf.
                procStart("30", "EstadisticaDeVentas")
            Else
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Contraseña inválida..."
            End If
        Else
            Beep()
            lblMsg.Visible = True
            lblMsg.Text = "No hay conexión con Servidor..."
        End If

    End Sub

    ''' <summary>
    ''' Loads the selected branch row, takes its aUrl as the SQL Server name, then rebuilds the
    ''' connection string and rereads PdvPrm. This sets mImpSvr for procStart and bolError for the
    ''' button handlers.
    ''' </summary>
    Private Sub Asignar_Sucursal()
        intI = DropDownList1.SelectedIndex
        Asignar_Variables()
        mPswCap = txtPsw.Text

        mstrSvrSql = strUrl
        Asignar_ConexionBD()
        Leer_Prm()
    End Sub

    ''' <summary>
    ''' Runs the report generator synchronously: the request is held until RepPdv.exe exits, and
    ''' then the PDF it wrote is streamed back.
    ''' </summary>
    Sub procStart(ByVal strRep As String, ByVal strNom As String)
        Dim p As Process
        Dim strArgument As String

        ' Replacing triple, then double, then single spaces turns the description into a single
        ' argument token. "Centro  Norte" becomes Centro_Norte, and four spaces become two
        ' underscores.
        strDes = Replace(strDes, "   ", "_")
        strDes = Replace(strDes, "  ", "_")
        strDes = Replace(strDes, " ", "_")

        ' The arguments are the report code, branch description, mImpSvr from PdvPrm and the
        ' branch server, separated by spaces. For example: 27 Centro_Norte PRN1 SRV01.
        strArgument = strRep & " " & strDes & " " & mImpSvr & " " & mstrSvrSql

        p = Process.Start(Server.MapPath("bin\RepPdv.exe"), strArgument)
        p.WaitForExit()

        strPDFname = mPathPdf & strRep & "_" & strNom & ".pdf"
        If Not bolError Then
            showPdfFile(strPDFname)
        End If
    End Sub

    ''' <summary>
    ''' A missing file leaves the response untouched, so the page renders again with no message.
    ''' </summary>
    Sub showPdfFile(ByVal strPDFname As String)

        If File.Exists(strPDFname) Then
            Dim pdfFile As New FileInfo(strPDFname)
            Response.ClearContent()
            Response.ClearHeaders()
            Response.Cache.SetCacheability(HttpCacheability.Public)
            Response.ContentType = "Application/pdf"
            Response.AddHeader("Content-Length", pdfFile.Length.ToString)
            ' inline asks the browser to display the PDF rather than save it; the name is the file
            ' part only, such as 11_AltoMovPluPorCantidad.pdf.
            Response.AddHeader("Content-Disposition", "inline; filename=" + pdfFile.Name)
            Response.WriteFile(pdfFile.FullName)
            Response.Flush()
            ' Ends the request here, so nothing after this call in the page life cycle writes to
            ' the response.
            Response.End()
        End If
    End Sub

    ''' <summary>
    ''' Each column is read in its own Try, so a missing column, a row index out of range or a
    ''' missing view yields an empty string for that value only.
    ''' </summary>
    Private Sub Asignar_Variables()
        Try
            strCve = mDavSuc(intI)("aCve").ToString.Trim()
        Catch ex As Exception
            strCve = ""
        End Try

        Try
            strDes = mDavSuc(intI)("aDes").ToString.Trim
        Catch ex As Exception
            strDes = ""
        End Try

        Try
            strUrl = mDavSuc(intI)("aUrl").ToString.Trim
        Catch ex As Exception
            strUrl = ""
        End Try

        Try
            strPsw = mDavSuc(intI)("aPsw").ToString.Trim
        Catch ex As Exception
            strPsw = ""
        End Try

    End Sub

    ''' <summary>
    ''' Only mstrSvrSql changes between calls, so the server chosen by Leer_Url or Asignar_Sucursal
    ''' decides which BDPdv database is used. With pooling off, each Open makes a new physical
    ''' connection.
    ''' </summary>
    Private Sub Asignar_ConexionBD()
        strBDPdv = "BDPdv"
        mstrCnnBDPdv = "Data Source=" & mstrSvrSql & ";User ID=sa;Password=" & mstrPswSql & ";Initial Catalog=" & strBDPdv & ";POOLING=FALSE"
    End Sub

    ''' <summary>
    ''' Reads row 0001 of PdvPrm by column position into shared settings. Defaults are set first, so
    ''' a failed read still leaves those values defined. Variables absent from the default block,
    ''' such as mSisAut, mSisDem, mdatFecOpe and mForNot, keep their earlier values when no row is
    ''' read.
    ''' </summary>
    Private Sub Leer_Prm()
        Try
            'Default valores
            mdecTc = 1
            mSvrSmtp = ""
            mCveSmtp = ""
            mSegSmtp = ""
            mPtoSmtp = ""
            mDeEmi = ""
            mPswEmi = ""
            mAsuEmi = ""
            mCopia = ""
            mPac = ""
            mUsuario = ""
            mPswUsuario = ""
            mVecSup = StrDup(8, "4")
            mStaFecVta = "0"
            mintMin1 = 60
            mintMin2 = 120
            mImpSvr = ""

            bolExiste = False
            bolError = True

            cnnBDPdv.ConnectionString = mstrCnnBDPdv
            ' A failure to connect jumps to the empty Catch with bolError still True, which the
            ' button handlers report as no connection to the server.
            cnnBDPdv.Open()

            strPdv = "SELECT * FROM PdvPrm WHERE PdvPrm_Cve = " & PreparaStr("0001")
            cmdPdv = New SqlCommand(strPdv, cnnBDPdv)
            dapPdv.SelectCommand = New SqlCommand(strPdv, cnnBDPdv)
            darPdv = cmdPdv.ExecuteReader()
            ' Each column has its own Try, so a NULL or differently typed value falls back to the
            ' default for that column only.
            If darPdv.HasRows Then
                If darPdv.Read() Then
                    Try
                        mdecTc = darPdv.GetDecimal(1)
                    Catch ex As Exception
                        mdecTc = 1
                    End Try

                    Try
                        mVecPdv = darPdv.GetString(2)
                    Catch ex As Exception
                        mVecPdv = StrDup(250, "0")
                    End Try
                    ' mExhRep is the first character of the vector; when column 2 is unreadable
                    ' the fallback of 250 zeros makes it "0".
                    mExhRep = Mid(mVecPdv, 1, 1)

                    Try
                        mSvrSmtp = darPdv.GetString(3).Trim
                    Catch ex As Exception
                        mSvrSmtp = ""
                    End Try

                    Try
                        mCveSmtp = darPdv.GetString(4).Trim()
                    Catch ex As Exception
                        mCveSmtp = ""
                    End Try

                    Try
                        mSegSmtp = darPdv.GetString(5).Trim()
                    Catch ex As Exception
                        mSegSmtp = ""
                    End Try

                    Try
                        mPtoSmtp = darPdv.GetString(6).Trim()
                    Catch ex As Exception
                        mPtoSmtp = ""
                    End Try

                    Try
                        mDeEmi = darPdv.GetString(7).Trim()
                    Catch ex As Exception
                        mDeEmi = ""
                    End Try

                    Try
                        mPswEmi = darPdv.GetString(8).Trim()
                    Catch ex As Exception
                        mPswEmi = ""
                    End Try

                    Try
                        mAsuEmi = darPdv.GetString(9).Trim()
                    Catch ex As Exception
                        mAsuEmi = ""
                    End Try

                    Try
                        mMsgEmi = darPdv.GetString(10).Trim()
                    Catch ex As Exception
                        mMsgEmi = ""
                    End Try

                    Try
                        mCopia = darPdv.GetString(11).Trim()
                    Catch ex As Exception
                        mCopia = ""
                    End Try

                    Try
                        mPac = darPdv.GetInt32(12)
                    Catch ex As Exception
                        mPac = ""
                    End Try

                    Try
                        mUsuario = darPdv.GetString(13).Trim()
                    Catch ex As Exception
                        mUsuario = ""
                    End Try

                    Try
                        mPswUsuario = darPdv.GetString(14).Trim()
                    Catch ex As Exception
                        mPswUsuario = ""
                    End Try

                    Try
                        strTabPagGrl = darPdv.GetString(15).Trim()
                    Catch ex As Exception
                        strTabPagGrl = ""
                    End Try

                    Try
                        mForNot = darPdv.GetString(16).Trim()
                    Catch ex As Exception
                        mForNot = "000"
                    End Try

                    Try
                        mintBtn = darPdv.GetInt32(17)
                    Catch ex As Exception
                        mintBtn = 0
                    End Try

                    Try
                        mVecSup = darPdv.GetString(18)
                    Catch ex As Exception
                        mVecSup = StrDup(8, "4")
                    End Try

                    ' Ordinals 19, 21 to 23 and 30 to 33 are not read, so the column order of
                    ' PdvPrm must match these positions.
                    Try
                        mdecCobExc = darPdv.GetDecimal(20)
                    Catch ex As Exception
                        mdecCobExc = 1000
                    End Try

                    Try
                        strVersionSvr = darPdv.GetString(24)
                    Catch ex As Exception
                        strVersionSvr = ""
                    End Try

                    Try
                        mImpSvr = darPdv.GetString(25).Trim()
                    Catch ex As Exception
                        mImpSvr = ""
                    End Try

                    Try
                        mStaFecVta = darPdv.GetString(26)
                    Catch ex As Exception
                        mStaFecVta = "0"
                    End Try

                    Try
                        mintMin1 = darPdv.GetInt32(27)
                    Catch ex As Exception
                        mintMin1 = 60
                    End Try

                    Try
                        mintMin2 = darPdv.GetInt32(28)
                    Catch ex As Exception
                        mintMin2 = 120
                    End Try

                    Try
                        mdecCmsGrl = darPdv.GetDecimal(29)
                    Catch ex As Exception
                        mdecCmsGrl = 0
                    End Try

                    Try
                        mSuc = darPdv.GetString(34)
                    Catch ex As Exception
                        mSuc = "000"
                    End Try

                    Try
                        mSvrCer = darPdv.GetString(35).Trim()
                    Catch ex As Exception
                        mSvrCer = ""
                    End Try

                    Try
                        mSvrRec = darPdv.GetString(36).Trim()
                    Catch ex As Exception
                        mSvrRec = ""
                    End Try

                    Try
                        mCodSeg = darPdv.GetString(37)
                    Catch ex As Exception
                        mCodSeg = ""
                    End Try

                    Try
                        mPunReq = darPdv.GetInt32(38)
                    Catch ex As Exception
                        mPunReq = 0
                    End Try

                    Try
                        mMetCanjPun = darPdv.GetString(39)
                    Catch ex As Exception
                        mMetCanjPun = "0"
                    End Try

                    Try
                        mMetAcumPun = darPdv.GetString(40)
                    Catch ex As Exception
                        mMetAcumPun = "0"
                    End Try

                    Try
                        strLicSie = darPdv.GetString(41)
                    Catch ex As Exception
                        strLicSie = ""
                    End Try

                    Try
                        mSvrRfc = darPdv.GetString(42).Trim()
                    Catch ex As Exception
                        mSvrRfc = ""
                    End Try

                    Try
                        modNombreEmpresa = darPdv.GetString(43).Trim()
                    Catch ex As Exception
                        modNombreEmpresa = ""
                    End Try

                    Try
                        mSisAut = darPdv.GetString(44)
                    Catch ex As Exception
                        mSisAut = "0"
                    End Try

                    Try
                        mSisDem = darPdv.GetString(45)
                    Catch ex As Exception
                        mSisDem = "0"
                    End Try

                    Try
                        mdatFecOpe = darPdv.GetDateTime(46)
                    Catch ex As Exception
                        mdatFecOpe = Today.Date
                    End Try

                    ' Reached only after a row is read, so bolError False means the parameters
                    ' came from this server.
                    bolExiste = True
                    bolError = False
                End If
            End If
        Catch ex As Exception

        Finally
            ' The success path releases the command, reader and connection.
            If Not bolError Then
                cmdPdv.Dispose()
                dapPdv.Dispose()
                darPdv.Close()
                cnnBDPdv.Close()
                cnnBDPdv.Dispose()
            Else
                ' No row read: the connection, if opened, is closed all the same, with its reader.
                cnnBDPdv.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Access is granted only when mSisAut is "1" and the operation date is today or later, for
    ''' both mSisDem "0" and "1". For example, with mdatFecOpe yesterday the license is reported as
    ''' expired. Any other mSisDem or mSisAut value leaves bolAut False with no message.
    ''' </summary>
    Private Sub Autorizar_Sistema()
        bolAut = False
        Select Case mSisDem
            Case "0"
                Select Case mSisAut
                    Case "0"
                        Beep()
                        lblMsg.Visible = True
                        lblMsg.Text = "Reportes Web no autorizados..."
                    Case "1"
                        If mdatFecOpe < Today.Date Then
                            Beep()
                            lblMsg.Visible = True
                            lblMsg.Text = "La licencia expiró..."
                        Else
                            bolAut = True
                        End If
                End Select
            Case "1"
                Select Case mSisAut
                    Case "0"
                        Beep()
                        lblMsg.Visible = True
                        lblMsg.Text = "Reportes Web no autorizados..."
                    Case "1"
                        If mdatFecOpe < Today.Date Then
                            Beep()
                            lblMsg.Visible = True
                            lblMsg.Text = "La licencia Demo expiró..."
                        Else
                            bolAut = True
                        End If
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Url.txt must contain at least one line; its first line, untrimmed, becomes the SQL Server
    ''' name for the first load. strUrl is used here only as the file path and is later overwritten
    ''' by Asignar_Variables.
    ''' </summary>
    Private Sub Leer_Url()
        strUrl = Server.MapPath("Sierra") & "\Url.txt"
        Dim Lines() As String = FileToArray(strUrl)
        mstrSvrSql = Lines(0)
    End Sub

    ''' <summary>
    ''' Returns every line of the file in order. A read error is logged through WriteErr, and the
    ''' lines read before the error are still returned.
    ''' </summary>
    Public Function FileToArray(ByVal filePath As String) As String()
        ' Read the file and save the lines in an ArrayList
        Dim fileReader As System.IO.StreamReader
        Dim lines As New System.Collections.ArrayList()
        Try
            fileReader = New System.IO.StreamReader(filePath)
            ' Peek returns -1 at end of file, so a final line without a newline is still read.
            Do While fileReader.Peek >= 0
                lines.Add(fileReader.ReadLine)
            Loop
        Catch ex As Exception
            WriteErr(ex.Message)
        Finally
            If Not fileReader Is Nothing Then fileReader.Close()
        End Try

        ' Convert the ArrayList to the String array to return
        Return lines.ToArray(GetType(String))
    End Function

    ''' <summary>
    ''' Appends a timestamped block to err.log in mPathPdf. During the first load Leer_Url runs
    ''' before mPathPdf is set, so an error there logs under whatever mPathPdf held before.
    ''' </summary>
    Public Sub WriteErr(ByVal str As String)
        Dim strFecha As String = Date.Now.ToString("dd/MM/yyyy HH:mm:ss:ffff tt")
        Dim objWriter As New System.IO.StreamWriter(mPathPdf & "err.log", True)
        objWriter.WriteLine("<<------------ " & strFecha & " ---------->>")
        objWriter.WriteLine(str)
        objWriter.Close()
    End Sub

    ''' <summary>
    ''' Uses the server from Url.txt, not a branch server, and leaves the rows reachable through
    ''' davSuc after the Finally block has released the adapter and connection. Errors are
    ''' swallowed, leaving davSuc at its previous value.
    ''' </summary>
    Private Sub Exhibe_Suc()
        Try
            cnnBDSuc.ConnectionString = mstrCnnBDPdv
            cnnBDSuc.Open()
            strSuc = "SELECT * FROM vwSuc "
            dapSuc.SelectCommand = New SqlCommand(strSuc, cnnBDSuc)

            dasSuc = New DataSet
            dapSuc.Fill(dasSuc, "tabSuc")
            datSuc = dasSuc.Tables("tabSuc")

            If Not dasSuc Is Nothing Then
                davSuc = New DataView
                davSuc = dasSuc.Tables("tabSuc").DefaultView
            End If
        Catch ex As Exception
        Finally
            dapSuc.Dispose()
            dasSuc.Dispose()
            cnnBDSuc.Close()
            cnnBDSuc.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Makes a SQL literal: blank input gives unquoted NULL, and other input has quotes doubled and
    ''' is wrapped. "0001" gives '0001', and O'Neil gives 'O''Neil'.
    ''' </summary>
    Private Function PreparaStr(ByVal strValor As String) As String
        If strValor.Trim() = "" Then
            PreparaStr = "NULL"
        Else
            strValor = Replace(strValor, "'", "''")
            PreparaStr = "'" & strValor.Trim() & "'"
        End If
    End Function

End Class
