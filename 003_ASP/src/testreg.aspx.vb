Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Net.Mail

Namespace ASP
''' <summary>
''' Page without markup controls; Page_Load decodes a Base64 request field, checks the serial it
''' carries against an Access table, updates that row and answers with a rewritten Base64 buffer.
''' </summary>
Public Class demo_testreg_aspx
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Shared across requests, so only the first instance builds the dependency list.
    ''' </summary>
    Private Shared __initialized As Boolean
    Private Shared __fileDependencies As Object

    Public Sub New()
        Me.AppRelativeVirtualPath = "~/demo/testreg.aspx"
        If Not __initialized Then
            Dim dependencies(0) As String
            dependencies(0) = "~/demo/testreg.aspx"
            __fileDependencies = GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
    End Sub

    ''' <summary>
    ''' Builds the sender, recipient and SMTP host from the same name pieces and sends
    ''' synchronously; a send failure raises into Page_Load, whose error jump still writes the
    ''' response.
    ''' </summary>
    Sub mailReport(ByVal subject As String, ByVal body As String)
        Dim domainSuffix As String = ".example"
        Dim fromUser As String = "support"
        Dim company As String = "examplesoft"
        Dim smtpHost As String
        Dim ToMail As String
        Dim MailFrom As String = fromUser & "@" & company & domainSuffix
        ToMail = company & "@" & company & domainSuffix
        Dim oMail As MailMessage = New MailMessage(MailFrom, ToMail)
        oMail.Subject = subject
        oMail.Body = body
        smtpHost = "mail." & company & domainSuffix
        Dim objSmtp As SmtpClient = New SmtpClient(smtpHost)
        objSmtp.UseDefaultCredentials = False
        objSmtp.Credentials = New System.Net.NetworkCredential(MailFrom, "<SMTP_PASSWORD>")
        objSmtp.Send(oMail)
    End Sub

    Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs)
        ' Any runtime error jumps straight to writing rbuff, so a failure still sends back
        ' whatever the buffer holds at that point.
        On Error GoTo Exit_Normally

        Dim sql As String
        Dim connstr As String
        Dim cust As String

        Dim myConnection As OleDbConnection
        Dim myCommand As OleDbCommand
        Dim myReader As OleDbDataReader

        Dim i As Integer
        Dim rbuff(200) As Byte

        Dim myDBpath As String

        ' Fills a default buffer, so requests that fail the checks below are answered with this 0
        ' to 100 pattern followed by zeros.
        For i = 0 To 100
            rbuff(i) = i
        Next
        Dim encodedRequest As String = Request("001")

        Dim outSerial As String
        Dim oddBytes(50) As Byte
        Dim evenBytes(50) As Byte
        Dim osVersion(50) As Byte
        Dim report As String
        Dim outComp As String
        Dim outMachineCode As String

        ' An empty field, one shorter than 138 characters, or one whose length is not a multiple
        ' of 4 is not processed, and the default buffer is returned.
        If encodedRequest = "" Then

        ElseIf encodedRequest.Length < 2 * 69 Then

        ElseIf encodedRequest.Length Mod 4 Then

        Else

            rbuff = Convert.FromBase64String(encodedRequest)

            ' Fields are interleaved, with even bytes starting at 8 and odd bytes at 7. Example: i
            ' = 21 reads evenBytes(21) from rbuff(50), the first serial character.
            For i = 0 To 50
                evenBytes(i) = rbuff(i * 2 + 8)
                oddBytes(i) = rbuff(i * 2 + 7)
            Next
            For i = 0 To 3
                osVersion(i) = rbuff(i + 120)
            Next

            ' The serial is 29 ASCII characters at rbuff 50, 52 … 106 and the machine code is 10
            ' characters at rbuff 8 … 26. The company name's length comes from rbuff(126), and
            ' cust is 10 characters at odd bytes 87 … 105.
            outSerial = System.Text.Encoding.ASCII.GetString(evenBytes, 21, 29)
            outMachineCode = System.Text.Encoding.ASCII.GetString(evenBytes, 0, 10)
            outComp = System.Text.Encoding.Default.GetString(oddBytes, 0, rbuff(126))
            cust = System.Text.Encoding.ASCII.GetString(oddBytes, 40, 10)

            ' Odd bytes 7 through 85 are replaced with random values from 1 to 200, so the reply
            ' does not echo the company name.
            Randomize()
            For i = 0 To 39
                rbuff(i * 2 + 7) = Int(200 * Rnd + 1)
            Next

            ' rbuff(33) is a random base from 0 to 7, and outcome codes are stored as offsets from
            ' it. rbuff(27) starts at +10, rbuff(47) at +1, and rbuff(3) and rbuff(68) start at
            ' zero.
            rbuff(33) = Int(8 * Rnd())
            rbuff(35) = rbuff(33) + 9
            rbuff(37) = rbuff(33) + 4
            rbuff(39) = rbuff(33) + 8
            rbuff(41) = rbuff(33) + 5
            rbuff(3) = 0
            rbuff(68) = 0
            rbuff(27) = rbuff(33) + 10

            rbuff(47) = rbuff(33) + 1

            ' A missing serial or machine code sets outcome +1 and skips the database.
            If outSerial = "" Or outMachineCode = "" Then
                rbuff(27) = rbuff(33) + 1
            Else
                report = "软件序列号：　　　" & outSerial & vbLf & "用户机器号：　　　" & outMachineCode & vbLf & _
                "用户单位名称：　　" & outComp & vbLf & _
                "客户机 IP 地址：　" & Request.UserHostAddress & vbLf & _
                "客户机操作系统：　" & Chr(osVersion(0)) & " " & osVersion(1).ToString & " " & osVersion(2).ToString & " " & (osVersion(3) - 1).ToString & vbLf & _
                "本次软件注册时间：" & Now() & vbLf

                myDBpath = "App_Data/dbdemo.mdb"

                connstr = "Provider=Microsoft.Jet.OLEDB.4.0;data source=" & Server.MapPath(myDBpath)

                ' For this cust value, any row with CISHU = 0 is taken and its serial handed out;
                ' otherwise the row is looked up by the client's serial.
                If cust = "6666666666" Then
                    sql = "select * from serials where CISHU=0"
                Else
                    sql = "select * from serials where SERIAL=?"
                End If

                myConnection = New OleDbConnection(connstr)
                myCommand = New OleDbCommand(sql, myConnection)
                If cust <> "6666666666" Then
                    myCommand.Parameters.AddWithValue("?", outSerial)
                End If
                myConnection.Open()
                myReader = myCommand.ExecuteReader()

                ' Finding a row sets rbuff(47) to offset 0.
                If myReader.Read() Then
                    rbuff(47) = rbuff(33) + 0
                    If cust = "6666666666" Then
                        outSerial = myReader("SERIAL")
                        ' Writes the 29 serial characters into even bytes 8 through 64 of the
                        ' reply.
                        For i = 0 To 28
                            rbuff(i * 2 + 8) = Asc(outSerial(i))
                        Next
                        rbuff(27) = rbuff(33) + 0
                    Else
                        ' Splits the count into high and low bytes. For example, CISHU 300 gives
                        ' rbuff(3) = 1 and rbuff(68) = 44.
                        rbuff(3) = (myReader("CISHU") \ 256)
                        rbuff(68) = myReader("CISHU") Mod 256
                        report = report & "软件已注册次数：　" & (myReader("CISHU") + 1).ToString & vbLf
                        ' A serial already used on a different machine gets outcome +4 and is not
                        ' updated; a first use or a repeat on the same machine goes on to the
                        ' update.
                        If myReader("CISHU") > 0 And myReader("JIQIHAO").ToString <> outMachineCode Then
                            rbuff(27) = rbuff(33) + 4
                        Else
                            GoTo Update_Serial
                        End If
                    End If
                    myReader.Close()
                    myConnection.Close()
                    GoTo Exit_Normally
Update_Serial:
                    ' Increments the count, shifts the previous date into RIQI1 and stamps RIQI2.
                    sql = "Update serials Set CISHU=CISHU+1,JIQIHAO=?,"

                    ' CISHU is read from the still-open reader before it is closed below, so RIQI0
                    ' is set only on first use.
                    If myReader("CISHU") = 0 Then
                        sql = sql & "RIQI0=Now(),"
                    End If
                    sql = sql & "RIQI1=RIQI2,RIQI2=Now()," & _
                            "USERDW=?,IP=? Where SERIAL=?"
                    myReader.Close()
                    myConnection.Close()
                    ' OleDb binds ? placeholders by position, so the values must be added in the
                    ' order JIQIHAO, USERDW, IP, SERIAL.
                    myCommand = New OleDbCommand(sql, myConnection)
                    myCommand.Parameters.AddWithValue("?", outMachineCode)
                    myCommand.Parameters.AddWithValue("?", outComp)
                    myCommand.Parameters.AddWithValue("?", If(Request.UserHostAddress, ""))
                    myCommand.Parameters.AddWithValue("?", outSerial)
                    myConnection.Open()
                    myCommand.ExecuteNonQuery()
                    ' On success the outcome is offset 0, and a second random base goes in
                    ' rbuff(23) with fixed offsets in bytes 17, 25, 29 and 31.
                    rbuff(27) = rbuff(33) + 0
                    rbuff(23) = Int(8 * Rnd())
                    rbuff(25) = rbuff(23) + 29
                    rbuff(17) = rbuff(23) + 24
                    rbuff(29) = rbuff(23) + 28
                    rbuff(31) = rbuff(23) + 25
                Else
                    ' An unknown serial, or no row with CISHU = 0, gives outcome +5.
                    rbuff(27) = rbuff(33) + 5
                    myConnection.Close()
                    GoTo Exit_Normally
                End If
                myConnection.Close()
                ' The report mail is sent only after a successful update.
                mailReport("示例试用-软件注册成功通知", report)
            End If

        End If

Exit_Normally:
        ' Replies with the first 138 bytes of rbuff encoded as Base64.
        Response.Write(Convert.ToBase64String(rbuff, 0, 69 * 2))

    End Sub

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As System.Web.HttpApplication
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

    Private Sub __BuildControlTree(ByVal __ctrl As demo_testreg_aspx)
        InitializeCulture()
    End Sub

    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        __BuildControlTree(Me)
        AddWrappedFileDependencies(__fileDependencies)
        ' Triggers request validation for this page's input.
        Request.ValidateInput()
    End Sub

    Public Overrides Function GetTypeHashCode() As Integer
        Return 5381
    End Function

    Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
