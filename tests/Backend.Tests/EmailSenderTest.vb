Imports TelvoLio
Imports Xunit

' Needs stubs/start: the SMTP stand-in on localhost. Mail with a blank user name or password
' can't be sent under Mono (README), so every call here logs in.
Public Class EmailSenderTest
    ''' <summary>
    ''' The non-ASCII letters must be encoded in the header. Subject in MailBox decodes Q-encoded
    ''' words so the text can be compared as it was sent.
    ''' </summary>
    Private Const HebrewSubject As String = "שלום subject"

    ''' <summary>
    ''' Returns the path of a new temp file holding stContent, used below as an attachment or logo
    ''' file.
    ''' </summary>
    Private Shared Function NewFile(ByVal stContent As String) As String
        Dim stPath As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(stPath, stContent)
        Return stPath
    End Function

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub SendEmailWCredentialsDeliversSubjectBodyAndAttachmentToEveryRecipient(ByVal bSsl As Boolean)
        ' Fresh addresses keep Received from finding another test's message. Both go into one
        ' comma-separated recipient string, and the theory runs with and without SSL.
        Dim stTo As String = NewAddress(), stCc As String = NewAddress()
        Dim sender As New EmailSender
        Dim bSent As Boolean = sender.SendEmailWCredentials("from@example.com", stTo & "," & stCc, False, HebrewSubject, "plain body", NewFile("attached text"), Server, User, Password, bSsl, Port)

        Assert.True(bSent, sender.ErrDesc)
        ' ErrDesc is also set on success, to a message that names the recipient string as given.
        Assert.Equal("Message Send to " & stTo & "," & stCc, sender.ErrDesc)
        Dim stRaw As String = Received(stTo)
        ' X-RcptTo holds the envelope recipients, joined by comma and space. Both addresses are in
        ' this one message.
        Assert.Equal(stTo & ", " & stCc, Header(stRaw, "X-RcptTo"))
        Assert.Equal(HebrewSubject, Subject(stRaw))
        Assert.Contains("plain body", stRaw)
        Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("attached text")), stRaw)
    End Sub

    <Fact>
    Public Sub Vb6SendEmailSendsAliasReplyToCopyAndHtml()
        Dim stTo As String = NewAddress(), stCc As String = NewAddress()
        Dim sender As New EmailSender
        Assert.True(sender.vb6SendEmail("from@example.com", "Sender Alias", stTo & "," & stCc, True, "html", "<b>bold</b>", "", Server, User, Password, False, True, Port, "reply@example.com"), sender.ErrDesc)
        Dim stRaw As String = Received(stTo)
        Assert.Equal("""Sender Alias"" <from@example.com>", Header(stRaw, "From"))
        Assert.Equal("reply@example.com", Header(stRaw, "Reply-To"))
        Assert.Equal(stTo & ", " & stCc & ", from@example.com", Header(stRaw, "X-RcptTo"))
        Assert.Null(Header(stRaw, "Bcc"))
        Assert.Contains("text/html", Header(stRaw, "Content-Type"))

        ' Without a Reply-To, replies go to the sender; without SendCopy there is no copy.
        stTo = NewAddress()
        Assert.True(sender.vb6SendEmail("from@example.com", "", stTo, False, "plain", "text", "", Server, User, Password, False, False, Port, ""), sender.ErrDesc)
        stRaw = Received(stTo)
        Assert.Equal("from@example.com", Header(stRaw, "From"))
        Assert.Equal("from@example.com", Header(stRaw, "Reply-To"))
        Assert.Equal(stTo, Header(stRaw, "X-RcptTo"))
        Assert.Contains("text/plain", Header(stRaw, "Content-Type"))
    End Sub

    <Fact>
    Public Sub SendEmailWithLogoLinksTheLogoUnderItsContentId()
        Dim stTo As String = NewAddress()
        Dim sender As New EmailSender
        ' The HTML refers to cid:companylogo, so the logo file must travel as a linked part with
        ' that Content-ID.
        Dim bSent As Boolean = sender.SendEmailWithLogo("from@example.com", stTo, False, "logo", "<p><img src=""cid:companylogo""></p>", "", Server, User, Password, False, True, NewFile("logo bytes"), Port)

        Assert.True(bSent, sender.ErrDesc)
        Dim stRaw As String = Received(stTo)
        Assert.Contains("multipart/related", stRaw)
        ' The header name's case is not fixed in the raw message, so the match ignores case.
        Assert.Matches("(?i)content-id: <companylogo>", stRaw)
        Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("logo bytes")), stRaw)
    End Sub

    <Fact>
    Public Sub FailedSendsReturnFalseWithTheReason()
        Dim sender As New EmailSender
        ' An empty recipient string makes the send fail, and ErrDesc must then hold a reason.
        Assert.False(sender.SendEmailWCredentials("from@example.com", "", False, "s", "b", "", Server, User, Password, False, Port))
        Assert.False(String.IsNullOrEmpty(sender.ErrDesc))

        Assert.False(sender.SendEmailWCredentials("from@example.com", NewAddress(), False, "s", "b", "", Server, User, "wrong", False, Port))
        ' The same sender object is reused, so ErrDesc must not keep the success text of an
        ' earlier call.
        Assert.DoesNotContain("Message Send", sender.ErrDesc)

        ' A missing attachment file also makes the send return False, even with a valid login.
        Assert.False(sender.SendEmailWCredentials("from@example.com", NewAddress(), False, "s", "b", "/nonexistent/file.pdf", Server, User, Password, False, Port))
        Assert.DoesNotContain("Message Send", sender.ErrDesc)
    End Sub
End Class
