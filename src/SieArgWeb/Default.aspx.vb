' Serves a password-protected page that lists branches and, for each report button, has the chosen
' branch produce a PDF, then streams that PDF to the browser. The first load reads a SQL server
' name from Sierra\Url.txt, builds a connection string from it, and fills the drop-down from the
' vwSuc view, one item per row in view order. Each button then runs the same chain.
' Asignar_Sucursal copies the selected row into strCve, strUrl and strPsw. MandarPeticion sends
' the report code over TCP to the branch host, TraerArchivo downloads the PDF over HTTP, and
' MostrarPDF writes it into the response. Each step of this chain reports failure through the
' shared bolError flag, which the handler checks before running the next step.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports System.Net.Mime
Imports System.Security.Permissions

Partial Public Class _Default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' TCP port on each branch host that MandarPeticion connects to; any port in the branch URL is
    ''' dropped and this one is used instead.
    ''' </summary>
    Public puerto As Integer = 9150
    ''' <summary>
    ''' Text of the branch's reply to the last report request, with trailing NUL padding removed;
    ''' success or failure never depends on it.
    ''' </summary>
    Public strRes As String
    ''' <summary>
    ''' Two-digit report code set by the clicked button, such as "03"; it is both the TCP message
    ''' and part of the PDF file names.
    ''' </summary>
    Public strRep As String
    ''' <summary>
    ''' Local folder where TraerArchivo saves reports and MostrarPDF looks for them; names are
    ''' appended directly, so it must end in a backslash.
    ''' </summary>
    Public strRepPath As String = "C:\SierraDocs\Reps\Pos\"

    ''' <summary>
    ''' The connection string sets POOLING=FALSE, so each Open on these objects makes a fresh server
    ''' connection.
    ''' </summary>
    Private cnnBDPdv As New SqlConnection      'Objetos para conexion
    Private cnnBDSuc As New SqlConnection

    Private dapPdv As New SqlDataAdapter      'Objetos para DAtos
    Private cmdPdv As New SqlCommand
    Private darPdv As SqlDataReader
    Private dasPdv As New DataSet
    Private strPdv As String

    Private dapSuc As New SqlDataAdapter      'Objetos para DAtos
    Private cmdSuc As New SqlCommand
    Private darSuc As SqlDataReader
    ''' <summary>
    ''' View over the vwSuc rows filled by Exhibe_Suc; Page_Load copies it to mDavSuc, which is what
    ''' Asignar_Variables reads.
    ''' </summary>
    Private davSuc As New DataView
    Private datSuc As New DataTable
    Private dasSuc As New DataSet
    Private strSuc As String

    Private bolExiste As Boolean
    ''' <summary>
    ''' Row index shared by the Page_Load fill loop and Asignar_Variables, which reads whichever row
    ''' intI points at when it is called.
    ''' </summary>
    Private intI As Integer
    ''' <summary>
    ''' Key of the selected branch; it goes into the local PDF name, so Asignar_Sucursal must set it
    ''' before TraerArchivo and MostrarPDF run.
    ''' </summary>
    Private strCve As String
    Private strDes As String
    Private strUrl As String
    ''' <summary>
    ''' Branch password from the aPsw column, compared exactly, including case, with what the user
    ''' typed in txtPsw.
    ''' </summary>
    Private strPsw As String
    ' One request's branch server, password and error state: these hide Module1's members of the
    ' same names, which every other request would overwrite meanwhile.
    Private mstrSvrSql, mPswCap As String
    ''' <summary>
    ''' Set True by any failing step of a report request and reset to False at the start of each
    ''' step, so the handlers read only the result of the step just run.
    ''' </summary>
    Private bolError As Boolean


    ''' <summary>
    ''' Setup runs only on the first request; postbacks rely on the drop-down items kept in view
    ''' state and on mDavSuc still holding the branch rows for Asignar_Sucursal.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            strPathUrl = Server.MapPath("Sierra") & "\Url.txt"
            'Se comprueba la existancia del archivo que trae la URL de reportes WEB
            If IO.File.Exists(strPathUrl) Then
                lblMsg.Visible = False
                lblMsg.Text = ""

                ' Order matters here. Leer_Url puts the SQL server name into mstrSvrSql, and
                ' Asignar_ConexionBD builds the connection string from it. Only after Exhibe_Suc
                ' has used that string does Asignar_Sucursal replace mstrSvrSql with the branch
                ' URL.
                Leer_Url()
                Label3.Text = Format(Today.Date, "dd-MMM-yyyy")
                mstrPswSql = "YOUR_SQL_PASSWORD"
                ' Drive of the process's current directory plus a fixed folder, so "C:" gives
                ' "C:\SierraDocs\Reps\Pos\". WriteErr logs here, and this is set after Leer_Url,
                ' so a read error in Leer_Url logs under the previous value.
                mPathPdf = Mid(CurDir(), 1, 2) & "\SierraDocs\Reps\Pos\"
                Asignar_ConexionBD()
                Exhibe_Suc()
                mDavSuc = davSuc
                If mDavSuc.Count > 0 Then
                    For intI = 0 To mDavSuc.Count - 1
                        Asignar_Variables()
                        ' Item text is the key, two spaces, then the description, so the item at
                        ' position n matches row n of mDavSuc; Asignar_Sucursal depends on this
                        ' one-to-one order.
                        DropDownList1.Items.Add((strCve & "  " & strDes))
                    Next
                    ' Selecting the first branch and loading its values at once lets a button work
                    ' without the user touching the list.
                    DropDownList1.SelectedIndex = 0
                    Asignar_Sucursal()

                Else
                    Beep()
                    lblMsg.Visible = True
                    lblMsg.Text = "No existen sucursales..."
                    Exit Sub
                End If


            Else 'If IO.File.Exists(strPathUrl) Then
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "No existe archivo Url.txt..."
                Exit Sub
            End If
        End If


    End Sub

    ''' <summary>
    ''' Each step runs only if the previous one left bolError False, and the failing step's message
    ''' names where the chain stopped. When MostrarPDF succeeds, Response.End ends the request, so
    ''' the last check runs only when the PDF file was not found.
    ''' </summary>
    Protected Sub btn01_Click(sender As Object, e As System.EventArgs) Handles btn01.Click
        Asignar_Sucursal()
        strRep = "01"
        ' The typed password must equal the branch's aPsw exactly; otherwise nothing is sent to
        ' the branch.
        If mPswCap = strPsw Then
            bolError = False

            MandarPeticion(strRep, mstrSvrSql)

            If bolError Then 'Si no hubo error mandando peticion te trae el archivo
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error de conexión..."
                Exit Sub
            End If
            TraerArchivo(strRep, mstrSvrSql)
            If bolError Then 'Si no hubo error creando pdf te lo muestra
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error al generar.."
                Exit Sub
            End If
            MostrarPDF(strRep)
            If bolError Then ' ya que se despliegue el pdf se borra d ela carpeta.
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error al exhbir..."
                Exit Sub
            End If
        Else
            bolError = True
            Beep()
            lblMsg.Visible = True
            lblMsg.Text = "Contraseña inválida..."
            Exit Sub
        End If
       

    End Sub

    ''' <summary>
    ''' Same chain as btn01_Click with report code "02"; only the message texts differ slightly.
    ''' </summary>
    Protected Sub btn02_Click(sender As Object, e As System.EventArgs) Handles btn02.Click
        Asignar_Sucursal()
        strRep = "02"
        If mPswCap = strPsw Then

            bolError = False

            MandarPeticion(strRep, mstrSvrSql)

            If bolError Then 'Si no hubo error mandando peticion te trae el archivo
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error de conexión..."
                Exit Sub
            End If
            TraerArchivo(strRep, mstrSvrSql)
            If bolError Then 'Si no hubo error creando pdf te lo muestra
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error al generar pdf.."
                Exit Sub
            End If
            MostrarPDF(strRep)
            If bolError Then ' ya que se despliegue el pdf se borra d ela carpeta.
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error al exhibir pdf..."
                Exit Sub
            End If
        Else
            bolError = True
            Beep()
            lblMsg.Visible = True
            lblMsg.Text = "Contraseña inválida..."
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Same chain as btn01_Click with report code "03".
    ''' </summary>
    Protected Sub btn03_Click(sender As Object, e As System.EventArgs) Handles btn03.Click
        Asignar_Sucursal()
        strRep = "03"
        If mPswCap = strPsw Then

            bolError = False

            MandarPeticion(strRep, mstrSvrSql)

            If bolError Then 'Si no hubo error mandando peticion te trae el archivo
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error de conexión..."
                Exit Sub
            End If
            TraerArchivo(strRep, mstrSvrSql)
            If bolError Then 'Si no hubo error creando pdf te lo muestra
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error al generar pdf.."
                Exit Sub
            End If
            MostrarPDF(strRep)
            If bolError Then ' ya que se despliegue el pdf se borra d ela carpeta.
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error al exhbir pdf..."
                Exit Sub
            End If
        Else
            bolError = True
            Beep()
            lblMsg.Visible = True
            lblMsg.Text = "Contraseña inválida..."
            Exit Sub
        End If


    End Sub

    ''' <summary>
    ''' Same chain as btn01_Click with report code "04".
    ''' </summary>
    Protected Sub btn04_Click(sender As Object, e As System.EventArgs) Handles btn04.Click
        Asignar_Sucursal()
        strRep = "04"
        If mPswCap = strPsw Then

            bolError = False

            MandarPeticion(strRep, mstrSvrSql)

            If bolError Then 'Si no hubo error mandando peticion te trae el archivo
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error de conexión..."
                Exit Sub
            End If
            TraerArchivo(strRep, mstrSvrSql)
            If bolError Then 'Si no hubo error creando pdf te lo muestra
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error al generar pdf.."
                Exit Sub
            End If
            MostrarPDF(strRep)
            If bolError Then ' ya que se despliegue el pdf se borra d ela carpeta.
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error al exhbir pdf..."
                Exit Sub
            End If
        Else
            bolError = True
            Beep()
            lblMsg.Visible = True
            lblMsg.Text = "Contraseña inválida..."
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Same chain as btn01_Click with report code "05".
    ''' </summary>
    Protected Sub btn05_Click(sender As Object, e As System.EventArgs) Handles btn05.Click
        Asignar_Sucursal()
        strRep = "05"
        If mPswCap = strPsw Then

            bolError = False

            MandarPeticion(strRep, mstrSvrSql)

            If bolError Then 'Si no hubo error mandando peticion te trae el archivo
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error de conexión..."
                Exit Sub
            End If
            TraerArchivo(strRep, mstrSvrSql)
            If bolError Then 'Si no hubo error creando pdf te lo muestra
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error al generar pdf.."
                Exit Sub
            End If
            MostrarPDF(strRep)
            If bolError Then ' ya que se despliegue el pdf se borra d ela carpeta.
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error al exhbir pdf..."
                Exit Sub
            End If
        Else
            bolError = True
            Beep()
            lblMsg.Visible = True
            lblMsg.Text = "Contraseña inválida..."
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Must run at the start of every button handler. It reloads strCve, strUrl and strPsw from the
    ''' row matching the selected list position, then copies the typed password and the branch URL
    ''' into this request's fields.
    ''' </summary>
    Private Sub Asignar_Sucursal()
        intI = Me.DropDownList1.SelectedIndex
        Asignar_Variables()
        mPswCap = txtPsw.Text
        mstrSvrSql = strUrl

    End Sub
    ''' <summary>
    ''' Downloads a report named code_name from the Reps/Pos folder under mstrSvrSql into mPathPdf,
    ''' then streams it. For example, strRep "01" and strNom "X" fetch mstrSvrSql/Reps/Pos/01_X.pdf
    ''' to mPathPdf &amp; "01_X.pdf". The download allows 5000 ms to connect and overwrites an older
    ''' copy. bolError records the outcome, and only a clean download reaches showPdfFile.
    ''' </summary>
    Public Sub procStart(ByVal strRep As String, ByVal strNom As String)
        Dim strFilePDF As String
        Dim strOrig As String
        strPDFname = mPathPdf & strRep & "_" & strNom & ".pdf"
        strOrig = mstrSvrSql & "/Reps/Pos/" & strRep & "_" & strNom & ".pdf"
        strFilePDF = strPDFname
        Try
            My.Computer.Network.DownloadFile(strOrig, strFilePDF, "", "", False, 5000, True, FileIO.UICancelOption.ThrowException)
            bolError = False
        Catch ex As Exception
            bolError = True

        End Try
        If Not bolError Then
            showPdfFile(strPDFname)
        End If
    End Sub

    ''' <summary>
    ''' Writes the file at the given full path into the response as an inline PDF and ends the
    ''' request; a missing file leaves the response untouched and sets no error flag.
    ''' </summary>
    Sub showPdfFile(ByVal strPDFname As String)

        If IO.File.Exists(strPDFname) Then
            Dim file As New System.IO.FileInfo(strPDFname)

            Response.ClearContent()
            Response.ClearHeaders()
            Response.Cache.SetCacheability(System.Web.HttpCacheability.Public)
            Response.ContentType = "Application/pdf"
            Response.AddHeader("Content Length", file.Length.ToString())
            Response.AddHeader("Content-Disposition", "inline; filename=" & file.Name)
            Response.WriteFile(file.FullName)
            Response.Flush()
            Response.End()
        End If

    End Sub

    ''' <summary>
    ''' Copies the four columns of row intI into the branch fields. Each read has its own fallback,
    ''' so a missing column or an out-of-range intI empties only the values it affects, and a
    ''' failure yields an empty string rather than an exception.
    ''' </summary>
    Private Sub Asignar_Variables()


        Try
            strCve = mDavSuc(intI).Item("aCve").ToString.Trim
        Catch ex As Exception
            strCve = ""
        End Try
        Try
            strDes = mDavSuc(intI).Item("aDes").ToString.Trim
        Catch ex As Exception
            strDes = ""
        End Try
        Try
            strUrl = mDavSuc(intI).Item("aUrl").ToString.Trim
        Catch ex As Exception
            strUrl = ""
        End Try
        Try
            strPsw = mDavSuc(intI).Item("aPsw").ToString.Trim
        Catch ex As Exception
            strPsw = ""
        End Try


    End Sub

    ''' <summary>
    ''' Builds the connection string for catalog BDLoc on the server named in mstrSvrSql. It must
    ''' therefore run after Leer_Url and before Asignar_Sucursal overwrites that field with a branch
    ''' URL.
    ''' </summary>
    Private Sub Asignar_ConexionBD()
        strBDPdv = "BDLoc"
        mstrCnnBDPdv = "Data Source=" & mstrSvrSql & ";User ID=sa;Password=" & mstrPswSql & ";Initial Catalog=" & strBDPdv & ";POOLING=FALSE"
    End Sub

    ''' <summary>
    ''' Loads the parameter row with key '0001' from PdvPrm into module-wide settings. Defaults are
    ''' set first, so a missing row leaves them in place. Each column is then read by ordinal with
    ''' its own fallback, which ties this code to PdvPrm's column order under SELECT *.
    ''' </summary>
    Private Sub Leer_Prm()
        Try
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
            ' bolError starts True and turns False only after a row has been read, so the Finally
            ' block closes the reader and connection only in that case.
            bolError = True
            cnnBDPdv.ConnectionString = mstrCnnBDPdv
            cnnBDPdv.Open()
            ' PreparaStr quotes the key, giving the condition PdvPrm_Cve = '0001'.
            strPdv = "SELECT * FROM PdvPrm WHERE PdvPrm_Cve = " & PreparaStr("0001")
            cmdPdv = New SqlCommand(strPdv, cnnBDPdv)
            dapPdv.SelectCommand = New SqlCommand(strPdv, cnnBDPdv)
            darPdv = cmdPdv.ExecuteReader
            If darPdv.HasRows Then
                If darPdv.Read Then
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
                    ' The first character of mVecPdv becomes mExhRep; with the fallback of 250
                    ' zeros it is "0".
                    mExhRep = Mid(mVecPdv, 1, 1)
                    Try
                        mSvrSmtp = darPdv.GetString(3).Trim
                    Catch ex As Exception
                        mSvrSmtp = ""
                    End Try
                    Try
                        mCveSmtp = darPdv.GetString(4).Trim
                    Catch ex As Exception
                        mCveSmtp = ""
                    End Try
                    Try
                        mSegSmtp = darPdv.GetString(5).Trim
                    Catch ex As Exception
                        mSegSmtp = ""
                    End Try
                    Try
                        mPtoSmtp = darPdv.GetString(6).Trim
                    Catch ex As Exception
                        mPtoSmtp = ""
                    End Try
                    Try
                        mDeEmi = darPdv.GetString(7).Trim
                    Catch ex As Exception
                        mDeEmi = ""
                    End Try
                    Try
                        mPswEmi = darPdv.GetString(8).Trim
                    Catch ex As Exception
                        mPswEmi = ""
                    End Try
                    Try
                        mAsuEmi = darPdv.GetString(9).Trim
                    Catch ex As Exception
                        mAsuEmi = ""
                    End Try
                    Try
                        mMsgEmi = darPdv.GetString(10).Trim
                    Catch ex As Exception
                        mMsgEmi = ""
                    End Try
                    Try
                        mCopia = darPdv.GetString(11).Trim
                    Catch ex As Exception
                        mCopia = ""
                    End Try
                    Try
                        mPac = darPdv.GetInt32(12)
                    Catch ex As Exception
                        mPac = ""
                    End Try
                    Try
                        mUsuario = darPdv.GetString(13).Trim
                    Catch ex As Exception
                        mUsuario = ""
                    End Try
                    Try
                        mPswUsuario = darPdv.GetString(14).Trim
                    Catch ex As Exception
                        mPswUsuario = ""
                    End Try
                    Try
                        strTabPagGrl = darPdv.GetString(15).Trim
                    Catch ex As Exception
                        strTabPagGrl = ""
                    End Try
                    Try
                        mForNot = darPdv.GetString(16).Trim
                    Catch ex As Exception
                        mForNot = "000"
                    End Try
                    Try
                        mintBtn = darPdv.GetInt32(17)
                    Catch ex As Exception
                        mintBtn = "0"
                    End Try
                    Try
                        mVecSup = darPdv.GetString(18)
                    Catch ex As Exception
                        mVecSup = StrDup(8, "4")
                    End Try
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
                        mImpSvr = darPdv.GetString(25).Trim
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
                        mdecCmsGrl = 0 'Traeme la comisio del grupo/depto
                    End Try
                    Try
                        mSuc = darPdv.GetString(34)
                    Catch ex As Exception
                        mSuc = "000"
                    End Try
                    Try
                        mSvrCer = darPdv.GetString(35).Trim
                    Catch ex As Exception
                        mSvrCer = ""
                    End Try
                    Try
                        mSvrRec = darPdv.GetString(36).Trim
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
                        mSvrRfc = darPdv.GetString(42).Trim
                    Catch ex As Exception
                        mSvrRfc = ""
                    End Try
                    Try
                        modNombreEmpresa = darPdv.GetString(43).Trim
                    Catch ex As Exception
                        modNombreEmpresa = ""
                    End Try
                    Try
                        mSisAut = darPdv.GetString(44) 'si el sistema está autorizado o no
                    Catch ex As Exception
                        mSisAut = "0"

                    End Try
                    Try
                        mSisDem = darPdv.GetString(45) 'demo=1, definitiva=0 
                    Catch ex As Exception
                        mSisDem = "0"

                    End Try

                    Try
                        mdatFecOpe = darPdv.GetDateTime(46) 'fecha de operacion
                    Catch ex As Exception
                        mdatFecOpe = Today.Date

                    End Try
                    ' Reached only when a row was read, so bolExiste and bolError together tell
                    ' callers whether the settings came from the table or from the defaults.
                    bolExiste = True
                    bolError = False
                End If
            End If
        Catch ex As Exception
        Finally
            If Not bolError Then
                cmdPdv.Dispose()
                dapPdv.Dispose()
                darPdv.Close()
                cnnBDPdv.Close()
                cnnBDPdv.Dispose()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Sets bolAut True only when mSisAut is "1" and mdatFecOpe is today or later, for both the
    ''' full edition (mSisDem "0") and the demo ("1"); the two editions differ only in the expiry
    ''' message. For example, an operation date of yesterday with mSisAut "1" shows the expiry
    ''' message. Any other value of mSisDem or mSisAut leaves bolAut False with no message.
    ''' </summary>
    Private Sub Autorizar_Sistema()
        bolAut = False
        Select Case mSisDem
            Case "0" 'Version Definitiva
                Select Case mSisAut
                    Case "0" 'licencia vencida sin autorizacion
                        Beep()
                        lblMsg.Visible = True
                        lblMsg.Text = "Reportes Web no autorizados..."
                    Case "1" 'autorizado
                        If mdatFecOpe < Today.Date Then
                            Beep()
                            lblMsg.Visible = True
                            lblMsg.Text = "La licencia expiró..."
                        Else
                            bolAut = True
                        End If
                End Select

            Case "1" 'version Demo
                Select Case mSisAut
                    Case "0" 'licencia vencida sin autorizacion
                        Beep()
                        lblMsg.Visible = True
                        lblMsg.Text = "Reportes Web no autorizados..."
                    Case "1" 'autorizado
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
    ''' Takes the first line of Sierra\Url.txt as the SQL server name. The file must have at least
    ''' one line, because arrUrl(0) on an empty array raises an exception. strUrl is reused here for
    ''' the path and later overwritten by Asignar_Variables.
    ''' </summary>
    Private Sub Leer_Url()
        strUrl = Server.MapPath("Sierra") & "\Url.txt"
        Dim arrUrl As String() = FileToArray(strUrl)
        mstrSvrSql = arrUrl(0)

    End Sub
    ''' <summary>
    ''' Same as Leer_Url but reads the fixed file c:\SierraDocs\Instancia.dat.
    ''' </summary>
    Private Sub Leer_Instancia()
        strUrl = "c:\SierraDocs\Instancia.dat"
        Dim arrUrl As String() = FileToArray(strUrl)
        mstrSvrSql = arrUrl(0)

    End Sub

    ''' <summary>
    ''' Returns the file's lines in order. Any read error is logged through WriteErr and the lines
    ''' read so far are returned, so a missing file yields an empty array rather than an exception.
    ''' </summary>
    Public Function FileToArray(ByVal filePath As String) As String()
        Dim fileData As New Collections.ArrayList()
        Dim sr As StreamReader = Nothing

        Try
            sr = New StreamReader(filePath)
            ' Peek returns -1 at end of stream, which ends the loop after the last line, including
            ' a final line with no line break.
            While sr.Peek() >= 0
                fileData.Add(sr.ReadLine())
            End While
        Catch ex As Exception
            WriteErr(ex.Message)
        Finally
            If Not (sr Is Nothing) Then
                sr.Close()
            End If
        End Try

        ' ToArray with a type gives an Array of String, which is converted to String() on return.
        Return fileData.ToArray(GetType(String))

    End Function

    ''' <summary>
    ''' Appends a timestamp banner and the message to err.log in mPathPdf, creating the file if
    ''' needed. The format mixes a 24-hour clock with an AM/PM marker and four fraction digits. If
    ''' the file cannot be opened, the exception goes back to the caller, even from inside
    ''' FileToArray's Catch.
    ''' </summary>
    Public Sub WriteErr(ByVal str As String)
        Dim dat As String
        dat = DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss:ffff tt")
        Dim sw As New StreamWriter(mPathPdf & "err.log", True)
        sw.WriteLine("<<------------ " & dat & " ---------->>")
        sw.WriteLine(str)
        sw.Close()
    End Sub


    ''' <summary>
    ''' Fills davSuc with every row of vwSuc using mstrCnnBDPdv. Errors are swallowed, in which case
    ''' davSuc keeps its earlier value and Page_Load decides from its Count; the connection is
    ''' closed in every case.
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
    ''' Makes a SQL string literal: single quotes are doubled and the value trimmed, so "it's "
    ''' becomes "'it''s'". A blank or all-space value becomes the unquoted word NULL.
    ''' </summary>
    Private Function PreparaStr(ByVal strValor As String) As String
        If strValor.Trim = "" Then
            Return "NULL"
        Else
            strValor = Replace(strValor, "'", "''")
            Return "'" + strValor.Trim + "'"
        End If
    End Function
    ''' <summary>
    ''' Asks the branch host to generate a report by sending the report code as ASCII over TCP to
    ''' port puerto and waiting for one reply. Any exception, including a failed connect or DNS
    ''' lookup, sets bolError.
    ''' </summary>
    Public Sub MandarPeticion(ByVal strRep As String, ByVal strServidor As String)
        Dim tcpClient As New System.Net.Sockets.TcpClient
        Try
            Dim ip_address As IPAddress
            Dim stream As Sockets.NetworkStream
            Dim strIp As String
            Dim bytes As Byte()
            Dim data As Byte()

            bolError = False

            strServidor = strServidor.Replace("http://", "")
            strServidor = strServidor.Split(":"c)(0)
            strIp = strServidor
            ip_address = Nothing
            ' A host name is resolved to its first IPv4 address; GetIpV4 throws when there is
            ' none, which lands in the Catch below.
            If Not IPAddress.TryParse(strServidor, ip_address) Then
                strIp = GetIpV4(strServidor)
            End If

            tcpClient.Connect(strIp, puerto)
            ' Get a client stream for reading and writing. 
            stream = tcpClient.GetStream()
            If stream.CanWrite And stream.CanRead Then
                ' Se graba en el socket 
                bytes = System.Text.Encoding.ASCII.GetBytes(strRep)
                stream.Write(bytes, 0, bytes.Length)
                ' VB array bounds are inclusive, so the buffer holds ReceiveBufferSize + 1 bytes.
                ' One Read fills at most ReceiveBufferSize of them, blocking until the branch
                ' sends something or closes.
                data = New Byte(tcpClient.ReceiveBufferSize) {}
                stream.Read(data, 0, tcpClient.ReceiveBufferSize)
                ' The unused tail of the buffer is zero bytes, which the Trim removes.
                strRes = System.Text.Encoding.ASCII.GetString(data).Trim(vbNullChar)
            End If

            If Not stream.CanRead Then
                bolError = True
                tcpClient.Close()
            ElseIf Not stream.CanWrite Then
                bolError = True
                tcpClient.Close()
            End If

            tcpClient.Close()
        Catch ex As Exception
            bolError = True
            tcpClient.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Downloads the branch's generated PDF for the report code over HTTP into strRepPath. Any
    ''' failure, such as the connection timeout, a missing file on the server or a local write
    ''' error, sets bolError.
    ''' </summary>
    Public Sub TraerArchivo(ByVal strRep As String, ByVal strServidor As String)
        Dim strOrig As String
        Dim strFilePDF As String
        ' The local name adds the branch key, so that users of two branches never share a file. For
        ' example, "03" of branch 001 downloads Rep03.pdf from the branch URL to RepDown03_001.pdf
        ' under strRepPath, overwriting any earlier copy.
        strOrig = strServidor & "/Reps/Pos/Rep" & strRep & ".pdf"
        strFilePDF = strRepPath & "RepDown" & strRep & "_" & strCve & ".pdf"
        bolError = False
        Try
            ' Empty user name and password make an anonymous request, and the connection must open
            ' within 500 ms.
            My.Computer.Network.DownloadFile(strOrig, strFilePDF, String.Empty, String.Empty, False, 500, True, FileIO.UICancelOption.ThrowException)
        Catch ex As Exception
            bolError = True
        End Try
    End Sub

    ''' <summary>
    ''' Streams the downloaded report into the response and ends the request; if the local file is
    ''' absent it only sets bolError.
    ''' </summary>
    Public Sub MostrarPDF(ByVal strPDFname As String)
        ' strPDFname arrives as the report code. This rebuilds the same local path that
        ' TraerArchivo wrote, so the two must change together.
        ' Rooted, as the download wrote it: Mono finds no file by a relative path with a drive letter.
        strPDFname = IO.Path.GetFullPath(strRepPath & "RepDown" & strPDFname & "_" & strCve & ".pdf")
        'Abrimos el archivo bajado en la ruta designada "strRepPath"
        bolError = False
        If IO.File.Exists(strPDFname) Then

            'Mandamos Abrir el pdf para exhibir la impresión
            Dim file As New System.IO.FileInfo(strPDFname)

            Response.ClearContent()
            Response.ClearHeaders()
            ' Public cacheability lets the browser and any proxy keep the PDF.
            Response.Cache.SetCacheability(System.Web.HttpCacheability.Public)
            Response.ContentType = "Application/pdf"
            Response.AddHeader("Content-Length", file.Length.ToString())
            Response.AddHeader("Content-Disposition", "inline; filename=" & file.Name)
            Response.WriteFile(file.FullName)
            Response.Flush()
            ' Response.End stops the page here, so nothing after the caller's MostrarPDF call runs
            ' when the file was found.
            Response.End()
        Else
            bolError = True

        End If

    End Sub

    ''' <summary>
    ''' Returns the first IPv4 address in the DNS answer for the name, skipping IPv6 entries; with
    ''' no IPv4 address it throws, and the caller turns that into bolError.
    ''' </summary>
    Public Function GetIpV4(ByVal server As String) As String
        Dim entry = Dns.GetHostEntry(server)
        Dim ipv4Str = ""
        For Each ip In entry.AddressList
            If ip.AddressFamily = Sockets.AddressFamily.InterNetwork Then
                ipv4Str = ip.ToString()
                Exit For
            End If
        Next
        If ipv4Str = "" Then Throw New Exception("No IPv4 found!")
        Return ipv4Str
    End Function

    ''' <summary>
    ''' Same chain as btn01_Click with report code "07".
    ''' </summary>
    Protected Sub btn07_Click(sender As Object, e As EventArgs) Handles btn07.Click
        Asignar_Sucursal()
        strRep = "07"
        If mPswCap = strPsw Then

            bolError = False

            MandarPeticion(strRep, mstrSvrSql)

            If bolError Then 'Si no hubo error mandando peticion te trae el archivo
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error de conexión..."
                Exit Sub
            End If
            TraerArchivo(strRep, mstrSvrSql)
            If bolError Then 'Si no hubo error creando pdf te lo muestra
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error al generar pdf.."
                Exit Sub
            End If
            MostrarPDF(strRep)
            If bolError Then ' ya que se despliegue el pdf se borra d ela carpeta.
                bolError = True
                Beep()
                lblMsg.Visible = True
                lblMsg.Text = "Error al exhibir pdf..."
                Exit Sub
            End If
        Else
            bolError = True
            Beep()
            lblMsg.Visible = True
            lblMsg.Text = "Contraseña inválida..."
            Exit Sub
        End If
    End Sub
End Class
