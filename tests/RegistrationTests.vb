''' <summary>
''' Plays the client software against testreg.aspx, then checks its binary answer and what the
''' logged-in list page shows afterwards. Ask packs a 138-byte request and Base64-encodes it. Send
''' puts that into the 001 query argument and decodes the page body back into bytes, and Status
''' reduces an answer to one number. The tests share one database and run one after another, so each
''' registering test uses its own serial. Mails reads the messages that a registration leaves under
''' MAILDIR.
''' </summary>
Public Class RegistrationTests
    ' The 138 bytes that the client software sends, as Page_Load reads them: the machine code in the
    ' even bytes from 8 and the serial in the even bytes from 50; the company in the odd bytes from 7,
    ' its length in byte 126, and the customer code in the odd bytes from 87; the system in 120-123.
    Private Shared Function Ask(ByVal serial As String, ByVal machine As String, Optional ByVal company As String = "测试单位", Optional ByVal cust As String = "0000000000") As Byte()
        ' Bytes not written stay 0. With the defaults, a 10-character machine code fills bytes 8,
        ' 10 … 26 and a 29-character serial fills 50 … 106. The four-character company becomes 12
        ' UTF-8 bytes in 7, 9 … 29, with 12 in byte 126, and the customer code fills 87 … 105.
        Dim data(137) As Byte
        Dim companyBytes As Byte() = Encoding.UTF8.GetBytes(company)
        ' Each character goes into a single byte, so machine codes, serials and customer codes
        ' must use characters below 256.
        For i As Integer = 0 To machine.Length - 1 : data(8 + 2 * i) = AscW(machine(i)) : Next
        For i As Integer = 0 To serial.Length - 1 : data(50 + 2 * i) = AscW(serial(i)) : Next
        For i As Integer = 0 To companyBytes.Length - 1 : data(7 + 2 * i) = companyBytes(i) : Next
        For i As Integer = 0 To cust.Length - 1 : data(87 + 2 * i) = AscW(cust(i)) : Next
        data(120) = AscW("W"c) : data(121) = 10 : data(124) = 1 : data(126) = companyBytes.Length
        Return Send(Convert.ToBase64String(data))
    End Function

    Private Shared Function Send(ByVal query As String) As Byte()
        Return Convert.FromBase64String(New Browser().Open("testreg.aspx" & If(query Is Nothing, "", "?001=" & Uri.EscapeDataString(query))))
    End Function

    ''' <summary>
    ''' Converting byte 27 to Integer first makes the subtraction Integer arithmetic. The tests
    ''' expect 0 when a registration is accepted, 4 when a registered serial is asked for on another
    ''' machine, and 5 for an unknown serial.
    ''' </summary>
    Private Shared Function Status(ByVal answer As Byte()) As Integer
        Return CInt(answer(27)) - answer(33)
    End Function

    ' The mails that the SMTP stand-in stored, each as its subject and its text.
    Private Shared Function Mails() As List(Of String())
        Dim result As New List(Of String())
        ' The header block of each stored file ends at its first blank line. The body that
        ' follows, parts(1), is read as one Base64 block.
        For Each file As String In Directory.GetFiles(Path.Combine(Environment.GetEnvironmentVariable("MAILDIR"), "new"))
            Dim parts As String() = Regex.Split(IO.File.ReadAllText(file), "\r?\n\r?\n", RegexOptions.None)
            Dim subject As New List(Of Byte)
            ' Subject words are Q-encoded. For example, =E6 gives byte 0xE6, an underscore gives a
            ' space, and any other character gives its own code. The bytes of all words are joined
            ' before being read as UTF-8, so a character split across two words still comes out
            ' whole.
            For Each word As Match In Regex.Matches(parts(0), "=\?utf-8\?Q\?(.*?)\?=", RegexOptions.IgnoreCase)
                For Each part As Match In Regex.Matches(word.Groups(1).Value, "=([0-9A-F]{2})|.")
                    subject.Add(If(part.Groups(1).Success, Convert.ToByte(part.Groups(1).Value, 16), AscW(If(part.Value = "_", " ", part.Value))))
                Next
            Next
            result.Add({Encoding.UTF8.GetString(subject.ToArray()), Encoding.UTF8.GetString(Convert.FromBase64String(parts(1).Trim()))})
        Next
        Return result
    End Function

    <Fact>
    Public Sub MissingOrMalformedRequestAnswersTheDefaultBuffer()
        ' The answer when no usable request arrives: byte i holds i up to 100, and 0 after that.
        ' So byte 100 is 100 and byte 101 is 0.
        Dim expected As Byte() = Enumerable.Range(0, 138).Select(Function(i) CByte(If(i <= 100, i, 0))).ToArray()
        Assert.Equal(expected, Send(Nothing))
        Assert.Equal(expected, Send("QUJD"))
        ' None of these yields a 138-byte request. The first sends no 001 argument, the
        ' four-character string decodes to only 3 bytes, and 139 characters is not a multiple of
        ' four.
        Assert.Equal(expected, Send(New String("A"c, 139)))
    End Sub

    <Fact>
    Public Sub CustomerCode6666666666HandsOutAnUnregisteredSerial()
        Dim answer As Byte() = Ask("", "", cust:="6666666666")
        Assert.Equal(0, Status(answer))
        ' The handed-out serial comes back in the even bytes from 8: 29 characters, five groups of
        ' five joined by four dashes. Its list row must show 0 in column 2, as a never-registered
        ' serial does.
        Dim serial As String = New String(Enumerable.Range(0, 29).Select(Function(i) ChrW(answer(8 + 2 * i))).ToArray())
        Dim browser As New Browser()
        browser.LogIn()
        Assert.Equal("0", browser.Row(serial)(2))
    End Sub

    <Fact>
    Public Sub RegistersAnUnregisteredSerialAndMailsTheReport()
        Const Serial As String = "A1B2C-D3E4F-G5H6J-K7L8M-N9P05"
        Assert.Equal(0, Status(Ask(Serial, "4D2C9A0B17")))
        Dim browser As New Browser()
        browser.LogIn()
        ' A row from Browser.Rows holds the background colour at index 0 and the count that each
        ' registration raises at index 2. Index 6 is a time that must equal index 10 after a first
        ' registration.
        Dim row As String() = browser.Row(Serial)
        Assert.Equal({"LightPink", "1"}, {row(0), row(2)})
        Assert.Equal({"测试单位", "4D2C9A0B17", "127.0.0.1"}, {row(7), row(8), row(11)})
        Assert.NotEqual("", row(6))
        Assert.Equal(row(6), row(10))
        Dim mail As String() = Mails().Single(Function(m) m(1).Contains(Serial))
        Assert.Equal("示例试用-软件注册成功通知", mail(0))
        Assert.Contains("4D2C9A0B17", mail(1))
        Assert.Contains("测试单位", mail(1))
    End Sub

    <Fact>
    Public Sub RegisteringAgainCountsOnTheSameMachineAndIsRefusedOnAnother()
        Const Serial As String = "A1B2C-D3E4F-G5H6J-K7L8M-N9P06"
        Dim browser As New Browser()
        browser.LogIn()
        Assert.Equal(0, Status(Ask(Serial, "77AA55CC33")))
        browser.Open("tAddRecord.aspx")
        Dim first As String() = browser.Row(Serial)
        ' Times are stored to the whole second, so waiting over a second makes the second
        ' registration's time differ from the first.
        Threading.Thread.Sleep(1100)
        Assert.Equal(0, Status(Ask(Serial, "77AA55CC33")))
        browser.Open("tAddRecord.aspx")
        Dim second As String() = browser.Row(Serial)
        Assert.Equal("2", second(2))
        ' The second registration keeps column 6, moves the earlier column 10 time into column 9,
        ' and writes a new time into column 10.
        Assert.Equal(first(6), second(6))
        Assert.Equal(first(10), second(9))
        Assert.NotEqual(first(10), second(10))
        ' The same serial asked for from another machine and company answers 4 and must leave its
        ' row exactly as it was.
        Assert.Equal(4, Status(Ask(Serial, "0000000001", "别的单位")))
        browser.Open("tAddRecord.aspx")
        Assert.Equal(second, browser.Row(Serial))
    End Sub

    <Fact>
    Public Sub UnknownSerialAnswersNotFound()
        Assert.Equal(5, Status(Ask("ZZZZZ-D3E4F-G5H6J-K7L8M-N9P05", "4D2C9A0B17")))
    End Sub
End Class
