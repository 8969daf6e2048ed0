Imports System.Text.RegularExpressions

''' <summary>
''' Reads back what the SMTP stand-in (stubs/smtp.py) stored in its maildir, with the settings
''' that stubs/start gives it.
''' </summary>
Public Module MailBox
    Public ReadOnly Server As String = "localhost"
    Public ReadOnly Port As Integer = CInt(Setting("SMTP_PORT", "2525"))
    Public ReadOnly User As String = Setting("SMTP_USER", "mailer")
    Public ReadOnly Password As String = Setting("SMTP_PASSWORD", "secret")

    Public Function Setting(ByVal stName As String, ByVal stDefault As String) As String
        Dim stValue As String = Environment.GetEnvironmentVariable(stName)
        Return If(String.IsNullOrEmpty(stValue), stDefault, stValue)
    End Function

    ''' <summary>A fresh address, so that each test finds its own message.</summary>
    Public Function NewAddress() As String
        Return Guid.NewGuid().ToString("N") & "@example.com"
    End Function

    ''' <summary>The raw message delivered to stAddress, waiting up to five seconds for it.</summary>
    Public Function Received(ByVal stAddress As String) As String
        Dim stFolder As String = IO.Path.Combine(Setting("SMTP_MAILDIR", "/tmp/maildir"), "new")
        For i As Integer = 1 To 50
            For Each stFile As String In IO.Directory.GetFiles(stFolder)
                Dim stRaw As String = IO.File.ReadAllText(stFile)
                If stRaw.Contains(stAddress) Then Return stRaw
            Next
            Threading.Thread.Sleep(100)
        Next
        Throw New Xunit.Sdk.XunitException("No message for " & stAddress)
    End Function

    Public Function Header(ByVal stRaw As String, ByVal stName As String) As String
        Dim m As Match = Regex.Match(stRaw, "^" & stName & ": (.*)$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
        Return If(m.Success, m.Groups(1).Value.TrimEnd(), Nothing)
    End Function

    ''' <summary>The subject, its Q-encoded words decoded.</summary>
    Public Function Subject(ByVal stRaw As String) As String
        Return Regex.Replace(Header(stRaw, "Subject"), "=\?([^?]+)\?Q\?([^?]*)\?=",
            Function(m) Text.Encoding.GetEncoding(m.Groups(1).Value).GetString(
                Regex.Matches(m.Groups(2).Value, "=[0-9A-F]{2}|.").Cast(Of Match)().Select(
                    Function(c) If(c.Value.Length = 3, Convert.ToByte(c.Value.Substring(1), 16), CByte(AscW(If(c.Value = "_", " ", c.Value))))).ToArray()))
    End Function
End Module
