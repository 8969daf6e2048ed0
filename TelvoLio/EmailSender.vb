''' <summary>
''' Sends SMTP mail through System.Net.Mail and exposes the class to COM through ComClass with fixed
''' identifiers. The many public overloads fill in defaults (port 25, empty sender alias, empty
''' reply-to, empty credentials, plain-text body) and forward to one of two full implementations.
''' The fourteen-argument SendEmailWCredentialsNew sends an ordinary message. The fifteen-argument
''' SendEmailWithLogo can also embed one image that the body references with cid:. Each send method
''' catches exceptions and returns True or False, leaving a status text in ErrDesc; that field is
''' shared by the whole instance, so callers should read it right after each call.
''' </summary>
<ComClass(EmailSender.ClassId, EmailSender.InterfaceId, EmailSender.EventsId)> _
Public Class EmailSender

    ''' <summary>
    ''' These GUIDs are the COM identity of the class, its interface and its event interface.
    ''' Registered COM clients bind to these values, so changing them breaks those clients.
    ''' </summary>
    Public Const ClassId As String = "c757f55e-f69f-49b2-b021-427493ca7115"
    Public Const InterfaceId As String = "929cced8-c588-4844-8878-dbb41e4218d2"
    Public Const EventsId As String = "4c1d5704-4dcc-46b4-aaed-4d62dcfa0832"

    ''' <summary>
    ''' Holds the outcome of the last send. On success it is "Message Send to " plus the raw stTo
    ''' text; on failure it is the exception message.
    ''' </summary>
    Dim _ErrDesc As String 'maintain ERR.DESCRIPTION BECAUSE NOT PASSING BYREF
    ''' <summary>
    ''' This property lets COM callers, who only get a Boolean back, read the reason for a failure.
    ''' The setter lets them clear it between calls.
    ''' </summary>
    Public Property ErrDesc() As String
        Get
            ErrDesc = Me._ErrDesc
        End Get
        Set(ByVal Value As String)
            _ErrDesc = Value
        End Set
    End Property

    ''' <summary>
    ''' Uses SMTP port 25 and forwards to the port overload below.
    ''' </summary>
    Public Function SendEmail(ByVal stFrom As String, ByVal stTo As String, ByVal SendCopy As Boolean, ByVal stSubject As String, ByVal stBody As String, ByVal stAttach As String, ByVal stServer As String) As Boolean
        Try
            SendEmail = SendEmail(stFrom, stTo, SendCopy, stSubject, stBody, stAttach, stServer, 25)
        Catch ex As Exception
            SendEmail = False
            ErrDesc = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Passes empty user and password, so the full method falls into its default-credentials branch
    ''' and the SSL argument (False) has no effect.
    ''' </summary>
    Public Function SendEmail(ByVal stFrom As String, ByVal stTo As String, ByVal SendCopy As Boolean, ByVal stSubject As String, ByVal stBody As String, ByVal stAttach As String, ByVal stServer As String, ByVal iServerPort As Int32) As Boolean
        Try
            SendEmail = SendEmailWCredentials(stFrom, stTo, SendCopy, stSubject, stBody, stAttach, stServer, "", "", False, iServerPort)
        Catch ex As Exception
            SendEmail = False
            ErrDesc = ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Supplies port 25 and forwards to the eleven-argument overload.
    ''' </summary>
    Public Function SendEmailWCredentials(ByVal stFrom As String, ByVal stTo As String, ByVal SendCopy As Boolean, ByVal stSubject As String, ByVal stBody As String, ByVal stAttach As String, ByVal stServer As String, ByVal StEmailUser As String, ByVal StEmailPwd As String, ByVal BoolEnableSSl As Boolean) As Boolean
        Try
            SendEmailWCredentials = SendEmailWCredentials(stFrom, stTo, SendCopy, stSubject, stBody, stAttach, stServer, StEmailUser, StEmailPwd, BoolEnableSSl, 25)
        Catch ex As Exception
            SendEmailWCredentials = False
            ErrDesc = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Fixes IsBodyHtml to False and forwards to the twelve-argument SendEmailWCredentialsNew,
    ''' which adds an empty alias and reply-to.
    ''' </summary>
    Public Function SendEmailWCredentials(ByVal stFrom As String, ByVal stTo As String, ByVal SendCopy As Boolean, ByVal stSubject As String, ByVal stBody As String, ByVal stAttach As String, ByVal stServer As String, ByVal StEmailUser As String, ByVal StEmailPwd As String, ByVal BoolEnableSSl As Boolean, ByVal iServerPort As Int32) As Boolean
        Try
            SendEmailWCredentials = SendEmailWCredentialsNew(stFrom, stTo, SendCopy, stSubject, stBody, stAttach, stServer, StEmailUser, StEmailPwd, BoolEnableSSl, False, iServerPort)
        Catch ex As Exception
            SendEmailWCredentials = False
            ErrDesc = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Builds one MailMessage, sends it synchronously and disposes it on both the success and the
    ''' failure path. Any exception along the way, such as a malformed address, a missing attachment
    ''' file or an SMTP error, is caught and turned into False, with the exception message in
    ''' ErrDesc.
    ''' </summary>
    Public Function SendEmailWCredentialsNew(ByVal stFrom As String, ByVal stAliasFrom As String, ByVal stTo As String, ByVal SendCopy As Boolean, ByVal stSubject As String, ByVal stBody As String, ByVal stAttach As String, ByVal stServer As String, ByVal StEmailUser As String, ByVal StEmailPwd As String, ByVal BoolEnableSSl As Boolean, ByVal IsBodyHtml As Boolean, ByVal iServerPort As Int32, ByVal stReplayTo As String) As Boolean
        Dim fi As Integer
        Dim objEmail As System.Net.Mail.MailMessage = Nothing
        Try
            Dim stAttachAddresses(), stToAddresses() As String
            Dim objSmtp As System.Net.Mail.SmtpClient
            Dim iAttach As Integer

            Dim ObjSenderAddress As System.Net.Mail.MailAddress
            Dim objReceiverAddress As System.Net.Mail.MailAddress
            Dim ObjcredentialNew As Net.NetworkCredential
            ' A blank or all-space alias gives a sender address without a display name. Otherwise
            ' the alias is shown as the sender's name.
            If stAliasFrom.Trim.CompareTo("") = 0 Then
                ObjSenderAddress = New System.Net.Mail.MailAddress(stFrom)
            Else
                ObjSenderAddress = New System.Net.Mail.MailAddress(stFrom, stAliasFrom)
            End If
            ' Recipients are comma-separated. Split on an empty stTo yields one empty element, and
            ' MailAddress rejects it, so the call returns False.
            stToAddresses = Split(stTo, ",")
            objReceiverAddress = New System.Net.Mail.MailAddress(stToAddresses(0))
            Dim objReplyToAddress As System.Net.Mail.MailAddress

            ' With no reply-to given, replies go to stFrom without the alias.
            If stReplayTo.Trim.CompareTo("") = 0 Then
                objReplyToAddress = New System.Net.Mail.MailAddress(stFrom)
            Else
                objReplyToAddress = New System.Net.Mail.MailAddress(stReplayTo)
            End If


            objEmail = New System.Net.Mail.MailMessage(ObjSenderAddress, objReceiverAddress)
            objEmail.Subject = stSubject
            objEmail.Body = stBody

            For fi = 1 To stToAddresses.Length - 1
                objEmail.To.Add(stToAddresses(fi))
            Next

            ' Attachment paths are separated by semicolons. Entries shorter than two characters
            ' are skipped, so "c:\a.pdf;;c:\b.txt;" attaches two files and an empty stAttach
            ' attaches none.
            stAttachAddresses = Split(stAttach, ";")
            For iAttach = 0 To stAttachAddresses.Length - 1
                If stAttachAddresses(iAttach).Length > 1 Then
                    ' Every file is sent as application/octet-stream whatever its extension. A
                    ' path that cannot be opened throws, and the whole send fails.
                    objEmail.Attachments.Add(New System.Net.Mail.Attachment(stAttachAddresses(iAttach), "application/octet-stream"))
                End If
            Next
            ' Only the subject gets the Windows-1255 encoding; the body encoding is left at the
            ' MailMessage default.
            objEmail.SubjectEncoding = System.Text.Encoding.GetEncoding("Windows-1255")
            objEmail.IsBodyHtml = IsBodyHtml
            objEmail.ReplyTo = objReplyToAddress
            objSmtp = New System.Net.Mail.SmtpClient(stServer, iServerPort)
            If SendCopy Then
                ' SendCopy puts the sender's own address on Bcc.
                objEmail.Bcc.Add(stFrom)
            End If
            ' Asks the server for a delivery status notification on failure only.
            objEmail.DeliveryNotificationOptions = Net.Mail.DeliveryNotificationOptions.OnFailure

            ' Credentials are used only when both user and password are non-blank after trimming.
            ' Otherwise default credentials apply and EnableSsl stays at the SmtpClient default,
            ' so BoolEnableSSl is ignored.
            If Not StEmailUser.Trim() = "" And Not StEmailPwd.Trim() = "" Then
                ObjcredentialNew = New Net.NetworkCredential(StEmailUser, StEmailPwd)
                objSmtp.UseDefaultCredentials = False
                objSmtp.Credentials = ObjcredentialNew
                objSmtp.EnableSsl = BoolEnableSSl
            Else
                objSmtp.UseDefaultCredentials = True
            End If

            objSmtp.Send(objEmail)
            SendEmailWCredentialsNew = True
            ' Reports the raw stTo text, not the parsed address list.
            ErrDesc = "Message Send to " & stTo
            ' Disposing the message releases the open attachment files.
            objEmail.Dispose()
        Catch ex As Exception
            SendEmailWCredentialsNew = False
            ErrDesc = ex.Message
            If objEmail IsNot Nothing Then objEmail.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Forwards every argument unchanged to the full SendEmailWCredentialsNew under a distinct,
    ''' non-overloaded name.
    ''' </summary>
    Public Function vb6SendEmail(ByVal stFrom As String, ByVal stAliasFrom As String, ByVal stTo As String, ByVal SendCopy As Boolean, ByVal stSubject As String, ByVal stBody As String, ByVal stAttach As String, ByVal stServer As String, ByVal StEmailUser As String, ByVal StEmailPwd As String, ByVal BoolEnableSSl As Boolean, ByVal IsBodyHtml As Boolean, ByVal iServerPort As Int32, ByVal stReplayTo As String) As Boolean
        Try
            vb6SendEmail = SendEmailWCredentialsNew(stFrom, stAliasFrom, stTo, SendCopy, stSubject, stBody, stAttach, stServer, StEmailUser, StEmailPwd, BoolEnableSSl, IsBodyHtml, iServerPort, stReplayTo)
        Catch ex As Exception
            vb6SendEmail = False
            ErrDesc = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Forwards with an empty alias and an empty reply-to, so the sender address has no display
    ''' name and replies go to stFrom.
    ''' </summary>
    Public Function SendEmailWCredentialsNew(ByVal stFrom As String, ByVal stTo As String, ByVal SendCopy As Boolean, ByVal stSubject As String, ByVal stBody As String, ByVal stAttach As String, ByVal stServer As String, ByVal StEmailUser As String, ByVal StEmailPwd As String, ByVal BoolEnableSSl As Boolean, ByVal IsBodyHtml As Boolean, ByVal iServerPort As Int32) As Boolean
        Try
            SendEmailWCredentialsNew = SendEmailWCredentialsNew(stFrom, "", stTo, SendCopy, stSubject, stBody, stAttach, stServer, StEmailUser, StEmailPwd, BoolEnableSSl, IsBodyHtml, iServerPort, "")
        Catch ex As Exception
            SendEmailWCredentialsNew = False
            ErrDesc = ex.Message
        End Try
    End Function


    ''' <summary>
    ''' Supplies port 25 and forwards to the twelve-argument overload.
    ''' </summary>
    Public Function SendEmailWCredentialsNew(ByVal stFrom As String, ByVal stTo As String, ByVal SendCopy As Boolean, ByVal stSubject As String, ByVal stBody As String, ByVal stAttach As String, ByVal stServer As String, ByVal StEmailUser As String, ByVal StEmailPwd As String, ByVal BoolEnableSSl As Boolean, ByVal IsBodyHtml As Boolean) As Boolean
        Try
            SendEmailWCredentialsNew = SendEmailWCredentialsNew(stFrom, stTo, SendCopy, stSubject, stBody, stAttach, stServer, StEmailUser, StEmailPwd, BoolEnableSSl, IsBodyHtml, 25)
        Catch ex As Exception
            SendEmailWCredentialsNew = False
            ErrDesc = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Supplies port 25 and forwards to the thirteen-argument SendEmailWithLogo.
    ''' </summary>
    Public Function SendEmailWithLogo(ByVal stFrom As String, ByVal stTo As String, ByVal SendCopy As Boolean, ByVal stSubject As String, ByVal stBody As String, ByVal stAttach As String, ByVal stServer As String, ByVal StEmailUser As String, ByVal StEmailPwd As String, ByVal BoolEnableSSl As Boolean, ByVal IsBodyHtml As Boolean, ByVal stLogoFile As String) As Boolean
        Try
            SendEmailWithLogo = SendEmailWithLogo(stFrom, stTo, SendCopy, stSubject, stBody, stAttach, stServer, StEmailUser, StEmailPwd, BoolEnableSSl, IsBodyHtml, stLogoFile, 25)
        Catch ex As Exception
            SendEmailWithLogo = False
            ErrDesc = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Follows the same path as the full SendEmailWCredentialsNew for addresses, Bcc, attachments
    ''' and sending. In addition, when the body contains cid:"…", it wraps the body in an HTML
    ''' alternate view carrying stLogoFile as a linked image. Failures put the message and the stack
    ''' trace in ErrDesc.
    ''' </summary>
    Public Function SendEmailWithLogo(ByVal stFrom As String, ByVal stAliasFrom As String, ByVal stTo As String, ByVal SendCopy As Boolean, ByVal stSubject As String, ByVal stBody As String, ByVal stAttach As String, ByVal stServer As String, ByVal StEmailUser As String, ByVal StEmailPwd As String, ByVal BoolEnableSSl As Boolean, ByVal IsBodyHtml As Boolean, ByVal stLogoFile As String, ByVal iServerPort As Int32, ByVal stReplayTo As String) As Boolean
        Dim fi As Integer
        Dim objEmail As System.Net.Mail.MailMessage = Nothing
        Try

            Dim stAttachAddresses(), stToAddresses() As String
            Dim LogoEmbedded As Boolean
            Dim objSmtp As System.Net.Mail.SmtpClient

            Dim ObjSenderAddress As System.Net.Mail.MailAddress
            Dim objReceiverAddress As System.Net.Mail.MailAddress
            Dim iAttach As Integer
            Dim iTagStartPos, iTagEndPos As Integer
            Dim ObjcredentialNew As Net.NetworkCredential
            Dim stTagName As String

            Dim lLogoResource As System.Net.Mail.LinkedResource
            Dim objReplyToAddress As System.Net.Mail.MailAddress
            ' The client is created before any address is parsed, so a bad server name fails here
            ' first.
            objSmtp = New System.Net.Mail.SmtpClient(stServer, iServerPort)
            If stAliasFrom.Trim.CompareTo("") = 0 Then
                ObjSenderAddress = New System.Net.Mail.MailAddress(stFrom)
            Else
                ObjSenderAddress = New System.Net.Mail.MailAddress(stFrom, stAliasFrom)
            End If
            stToAddresses = Split(stTo, ",")
            objReceiverAddress = New System.Net.Mail.MailAddress(stToAddresses(0))
            If stReplayTo.Trim.CompareTo("") = 0 Then
                objReplyToAddress = New System.Net.Mail.MailAddress(stFrom)
            Else
                objReplyToAddress = New System.Net.Mail.MailAddress(stReplayTo)
            End If

            objEmail = New System.Net.Mail.MailMessage(ObjSenderAddress, objReceiverAddress)
            objEmail.Subject = stSubject
            objEmail.Body = stBody

            For fi = 1 To stToAddresses.Length - 1
                objEmail.To.Add(stToAddresses(fi))
            Next

            stAttachAddresses = Split(stAttach, ";")

            If SendCopy Then
                objEmail.Bcc.Add(stFrom)
            End If
            objEmail.Subject = stSubject
            objEmail.ReplyTo = objReplyToAddress
            LogoEmbedded = False
            objEmail.SubjectEncoding = System.Text.Encoding.GetEncoding("Windows-1255")
            ' vbTextCompare makes the match case-insensitive, so "CID:" is found as well.
            iTagStartPos = InStr(stBody, "cid:", vbTextCompare)
            ' Only the first "cid:" in the body is used. A match at position 1, or one with no
            ' double quote after it, leaves LogoEmbedded False, so no logo is embedded.
            If iTagStartPos > 1 Then
                ' The search starts at "cid:" itself, so the first double quote after the tag ends
                ' the content id.
                iTagEndPos = InStr(iTagStartPos, stBody, """")
                If iTagEndPos > iTagStartPos Then
                    ' Converts the end position into the length of the content id. InStr is
                    ' 1-based and Substring is 0-based. For the body <img src="cid:logo">,
                    ' iTagStartPos is 11 and the closing quote is at 19, so the length is
                    ' 19 - 11 - 4 = 4 and Substring(14, 4) gives "logo".
                    iTagEndPos = iTagEndPos - iTagStartPos - 4
                    stTagName = stBody.Substring(iTagStartPos + 3, iTagEndPos)
                    ' insert the body of the mail
                    Dim vHtmlView As System.Net.Mail.AlternateView = System.Net.Mail.AlternateView.CreateAlternateViewFromString(stBody, System.Text.Encoding.GetEncoding(1255), "text/html")
                    ' Create a LinkedResource object for each embedded image
                    lLogoResource = New System.Net.Mail.LinkedResource(stLogoFile)
                    ' The content id must equal the text after cid: in the body so that mail
                    ' clients can resolve the image reference to this resource.
                    lLogoResource.ContentId = stTagName
                    vHtmlView.LinkedResources.Add(lLogoResource)
                    ' Body still holds stBody, with IsBodyHtml left False, so the message carries
                    ' that text alongside this HTML view.
                    objEmail.AlternateViews.Add(vHtmlView)

                    LogoEmbedded = True
                End If
            End If

            ' LogoEmbedded True means the HTML alternate view carries the body and the IsBodyHtml
            ' argument is ignored.
            If LogoEmbedded = False Then
                objEmail.IsBodyHtml = IsBodyHtml
                objEmail.Body = stBody
            End If
            ' Attachments are added after the logo decision, under the same rule as in
            ' SendEmailWCredentialsNew: entries of two or more characters each.
            For iAttach = 0 To stAttachAddresses.Length - 1
                If stAttachAddresses(iAttach).Length > 1 Then
                    objEmail.Attachments.Add(New System.Net.Mail.Attachment(stAttachAddresses(iAttach), "application/octet-stream"))
                End If
            Next

            objEmail.DeliveryNotificationOptions = Net.Mail.DeliveryNotificationOptions.OnFailure

            ' Unlike SendEmailWCredentialsNew, there is no Trim here, so a user or password made
            ' only of spaces counts as supplied and is sent as credentials.
            If Not StEmailUser = "" And Not StEmailPwd = "" Then
                ObjcredentialNew = New Net.NetworkCredential(StEmailUser, StEmailPwd)
                objSmtp.UseDefaultCredentials = False
                objSmtp.Credentials = ObjcredentialNew
                objSmtp.EnableSsl = BoolEnableSSl
            Else
                objSmtp.UseDefaultCredentials = True
            End If

            objSmtp.Send(objEmail)
            SendEmailWithLogo = True

            ErrDesc = "Message Send to " & stTo
            objEmail.Dispose()
        Catch ex As Exception
            SendEmailWithLogo = False
            ' The message and the stack trace are joined with no separator.
            ErrDesc = ex.Message & ex.StackTrace
            If objEmail IsNot Nothing Then objEmail.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Forwards with an empty alias and an empty reply-to to the fifteen-argument
    ''' SendEmailWithLogo. Failures caught here also append the stack trace.
    ''' </summary>
    Public Function SendEmailWithLogo(ByVal stFrom As String, ByVal stTo As String, ByVal SendCopy As Boolean, ByVal stSubject As String, ByVal stBody As String, ByVal stAttach As String, ByVal stServer As String, ByVal StEmailUser As String, ByVal StEmailPwd As String, ByVal BoolEnableSSl As Boolean, ByVal IsBodyHtml As Boolean, ByVal stLogoFile As String, ByVal iServerPort As Int32) As Boolean
        Try
            SendEmailWithLogo = SendEmailWithLogo(stFrom, "", stTo, SendCopy, stSubject, stBody, stAttach, stServer, StEmailUser, StEmailPwd, BoolEnableSSl, IsBodyHtml, stLogoFile, iServerPort, "")
        Catch ex As Exception
            SendEmailWithLogo = False
            ErrDesc = ex.Message & ex.StackTrace
        End Try
    End Function


End Class
