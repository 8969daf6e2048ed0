' Runs a COM print-to-PDF job queue on a worker thread. One of three public methods packs its
' arguments into a MyParameters object, clears the status flags, starts ThreadTask and returns at
' once. ThreadTask waits for a print job to reach the queue and converts it to the requested file.
' It can then sign the file, either through the converter's own signature settings or through an
' external program, and can mail the result. Callers learn the outcome only through the shared
' fields: they poll IsFinshed until it is True, then read Ans and ErrorString.
Imports System.Threading
Imports TelvoLio


Public Class CreatePdf
    ''' <summary>
    ''' True only while the worker waits in WaitForJob, so a caller polling SendToPrinter sees
    ''' exactly the window in which a job must arrive in the queue.
    ''' </summary>
    Private m_SendToPrinter As Boolean

    ''' <summary>
    ''' Set False before each run starts and True on every exit path inside ThreadTask's Try,
    ''' including the Catch, so a poller can wait on it.
    ''' </summary>
    Private m_IsFinshed As Boolean
    Public Property IsFinshed() As Boolean
        Get
            Return m_IsFinshed
        End Get
        Set(ByVal value As Boolean)
            m_IsFinshed = value
        End Set
    End Property

    ''' <summary>
    ''' Meaningful only once IsFinshed is True; the worker sets it True only at the end of the full
    ''' success path, after conversion, optional signing and optional mail.
    ''' </summary>
    Private m_ans As Boolean
    Public Property Ans() As Boolean
        Get
            Return m_ans
        End Get
        Set(ByVal value As Boolean)
            m_ans = value
        End Set
    End Property

    ''' <summary>
    ''' Cleared when the worker starts and filled on each failure path with either a fixed message,
    ''' the mail sender's ErrDesc or the exception message.
    ''' </summary>
    Private m_ErrorString As String
    Public Property ErrorString() As String
        Get
            Return m_ErrorString
        End Get
        Set(ByVal value As String)
            m_ErrorString = value
        End Set
    End Property

    Public Property SendToPrinter() As Boolean
        Get
            Return m_SendToPrinter
        End Get
        Set(ByVal value As Boolean)
            m_SendToPrinter = value
        End Set
    End Property

    ''' <summary>
    ''' Lets a directory name be joined with a file name by plain concatenation, e.g. "C:\app"
    ''' becomes "C:\app\" while "C:\app\" is returned unchanged.
    ''' </summary>
    Private Function AddSlashToEndOfPath(ByVal stPath As String) As String

        If stPath.EndsWith("\") Then
            Return stPath
        Else
            Return stPath + "\"
        End If

    End Function

    ''' <summary>
    ''' Prepares a value for placement inside double quotes on a command line. Backslashes before a
    ''' quote are doubled and the quote is escaped, so a"b becomes a\"b. Trailing backslashes are
    ''' doubled, so dir\ becomes dir\\ and does not escape the closing quote added by the caller.
    ''' Nothing yields an empty string.
    ''' </summary>
    Private Function EscapeArgument(ByVal value As Object) As String
        If value Is Nothing Then Return ""
        Dim stValue As String = CStr(value)
        stValue = System.Text.RegularExpressions.Regex.Replace(stValue, "(\\*)""", "$1$1\""")
        stValue = System.Text.RegularExpressions.Regex.Replace(stValue, "(\\+)$", "$1$1")
        Return stValue
    End Function

    'SIGN
    Public Sub CreatePdfFileAndSignIt(ByVal iPdfVer As Integer, ByVal stFileName As String, ByVal bShowFile As Boolean, ByVal iSecondsToWait As Integer, ByVal stLogFile As String, ByVal stSignProgram As String, ByVal stParmOne As String, ByVal stParmTwo As String, ByVal stParmThree As String, ByVal stParmFour As String, ByVal stParmFive As String, ByVal bSendMail As Boolean, ByVal stMailServer As String, ByVal stMailUserName As String, ByVal stMailUserPassword As String, ByVal stMailServerPort As String, ByVal bMailIsSSL As Boolean, ByVal stMailAddressFrom As String, ByVal stMailAddressAlias As String, ByVal stMailAddressTo As String, ByVal stMailReplayAddress As String, ByVal bMailSendCopyToSender As Boolean, ByVal bMailIsBodyHtml As Boolean, ByVal stMailSubject As String, ByVal stMailBodyMessage As String, ByVal stMailAttachmentFile As String)

        ' A new Thread is a foreground thread by default, so the process stays alive until the job
        ' finishes or fails.
        Dim oThread As New System.Threading.Thread(AddressOf ThreadTask)
        Dim Param As New MyParameters
        Param.FileName = stFileName
        Param.ShowFile = bShowFile
        Param.SecondsToWait = iSecondsToWait
        Param.LogFile = stLogFile
        Param.PdfVer = iPdfVer
        Param.SignPdf = True
        Param.SignWithPdfCreator = False
        Param.SignProgram = stSignProgram
        Param.parmOne = stParmOne
        Param.parmTwo = stParmTwo
        Param.parmThree = stParmThree
        Param.parmFour = stParmFour
        Param.parmFive = stParmFive
        Param.SendMail = bSendMail
        ' Mail settings are copied only when mail is requested; otherwise those fields keep
        ' whatever MyParameters starts with and are never read, because SendMail is False.
        If bSendMail Then
            Param.MailServer = stMailServer
            Param.MailUserName = stMailUserName
            Param.MailUserPassword = stMailUserPassword
            Param.MailServerPort = stMailServerPort
            Param.MailIsSSL = bMailIsSSL
            Param.MailAddressFrom = stMailAddressFrom
            Param.MailAddressAlias = stMailAddressAlias
            Param.MailAddressTo = stMailAddressTo
            Param.MailReplayAddress = stMailReplayAddress
            Param.MailSendCopyToSender = bMailSendCopyToSender
            Param.MailIsBodyHtml = bMailIsBodyHtml
            Param.MailSubject = stMailSubject
            Param.MailBodyMessage = stMailBodyMessage
            Param.MailAttachmentFile = stMailAttachmentFile

        End If

        ' Reset before Start so a caller polling right after this method returns does not see the
        ' previous run's finished state.
        m_IsFinshed = False
        m_ans = False
        oThread.Start(Param)

    End Sub
    Public Sub CreateSignPdfFile(ByVal iPdfVer As Integer, ByVal stFileName As String, ByVal bShowFile As Boolean, ByVal iSecondsToWait As Integer, ByVal stLogFile As String, ByVal stCertificateFile As String, ByVal stSignaturePassword As String, ByVal bSendMail As Boolean, ByVal stMailServer As String, ByVal stMailUserName As String, ByVal stMailUserPassword As String, ByVal stMailServerPort As String, ByVal bMailIsSSL As Boolean, ByVal stMailAddressFrom As String, ByVal stMailAddressAlias As String, ByVal stMailAddressTo As String, ByVal stMailReplayAddress As String, ByVal bMailSendCopyToSender As Boolean, ByVal bMailIsBodyHtml As Boolean, ByVal stMailSubject As String, ByVal stMailBodyMessage As String, ByVal stMailAttachmentFile As String)

        Dim oThread As New System.Threading.Thread(AddressOf ThreadTask)
        Dim Param As New MyParameters
        Param.FileName = stFileName
        Param.ShowFile = bShowFile
        Param.SecondsToWait = iSecondsToWait
        Param.LogFile = stLogFile
        Param.PdfVer = iPdfVer
        Param.SignPdf = True
        ' Unlike CreatePdfFileAndSignIt, signing here is done by the converter itself using the
        ' certificate file and password, and no external program is started.
        Param.SignWithPdfCreator = True
        Param.CertificateFile = stCertificateFile
        Param.SignaturePassword = stSignaturePassword
        Param.SendMail = bSendMail
        If bSendMail Then
            Param.MailServer = stMailServer
            Param.MailUserName = stMailUserName
            Param.MailUserPassword = stMailUserPassword
            Param.MailServerPort = stMailServerPort
            Param.MailIsSSL = bMailIsSSL
            Param.MailAddressFrom = stMailAddressFrom
            Param.MailAddressAlias = stMailAddressAlias
            Param.MailAddressTo = stMailAddressTo
            Param.MailReplayAddress = stMailReplayAddress
            Param.MailSendCopyToSender = bMailSendCopyToSender
            Param.MailIsBodyHtml = bMailIsBodyHtml
            Param.MailSubject = stMailSubject
            Param.MailBodyMessage = stMailBodyMessage
            Param.MailAttachmentFile = stMailAttachmentFile

        End If

        m_IsFinshed = False
        m_ans = False
        oThread.Start(Param)

    End Sub
    ''' <summary>
    ''' Plain conversion: signing and mail are switched off, so the worker stops after ConvertTo
    ''' succeeds.
    ''' </summary>
    Public Sub CreatePdfFile(ByVal iPdfVer As Integer, ByVal stFileName As String, ByVal bShowFile As Boolean, ByVal iSecondsToWait As Integer, ByVal stLogFile As String)


        Dim oThread As New System.Threading.Thread(AddressOf ThreadTask)
        Dim Param As New MyParameters
        Param.FileName = stFileName
        Param.ShowFile = bShowFile
        Param.SecondsToWait = iSecondsToWait
        Param.LogFile = stLogFile
        Param.PdfVer = iPdfVer

        Param.SignPdf = False
        Param.SignWithPdfCreator = False
        Param.SendMail = False
        m_IsFinshed = False
        m_ans = False
        oThread.Start(Param)

    End Sub
    Private Sub ThreadTask(ByVal data As Object)
        ' Tracks whether the COM queue exists, so the Catch calls ReleaseCom only when
        ' CreateObject succeeded.
        Dim bQueueCreated As Boolean = False
        Dim Param As MyParameters = CType(data, MyParameters)
        Dim pdfCreatorJobQueue As Object = Nothing
        Dim pdfCreatorJob As Object
        Try
            ' A PdfVer of 220 or more selects the "PDFCreator.JobQueue" ProgID; any lower value
            ' selects the "PDFCreatorBeta" one.
            If Param.PdfVer >= 220 Then
                pdfCreatorJobQueue = CreateObject("PDFCreator.JobQueue")
            Else
                pdfCreatorJobQueue = CreateObject("PDFCreatorBeta.JobQueue")
            End If
            bQueueCreated = True
            m_IsFinshed = False
            m_ans = False

            m_SendToPrinter = False
            ErrorString = ""
            ' With no log path given, the log goes next to the entry assembly as CreatePdfLog.txt.
            If String.IsNullOrEmpty(Param.LogFile) Then Param.LogFile = AddSlashToEndOfPath(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location)) & "CreatePdfLog.txt"

            'Initialize the Queue (just default)
            pdfCreatorJobQueue.Initialize()
            m_SendToPrinter = True
            'You have to wait for serving the job into the queue
            If Not pdfCreatorJobQueue.WaitForJob(Param.SecondsToWait) Then
                ' On timeout the queue is released and the run ends as failed without converting
                ' anything.
                pdfCreatorJobQueue.ReleaseCom()
                m_SendToPrinter = False
                m_IsFinshed = True
                m_ans = False
                ErrorString = "The print job did not reach the queue within" & Param.SecondsToWait.ToString & " seconds"
                WriteToFile(Param.LogFile, ErrorString)
                Exit Sub
            End If
            m_SendToPrinter = False

            'Selecting the new PDF
            pdfCreatorJob = pdfCreatorJobQueue.NextJob()
            pdfCreatorJob.SetProfileSetting("OutputFormat", "Pdf") ' avoid the Select PDF file format window on 1.3+ 
            If Param.ShowFile = True Then
                pdfCreatorJob.SetProfileSetting("OpenViewer", "true") ' Open the viewer
            Else
                pdfCreatorJob.SetProfileSetting("OpenViewer", "false")
            End If
            ' When signing is requested without the converter (external program case), converter
            ' signing is explicitly disabled so only the external program signs.
            If Param.SignPdf = True And Param.SignWithPdfCreator = True Then
                pdfCreatorJob.SetProfileSetting("PdfSettings.Signature.Enabled", "true")
                pdfCreatorJob.SetProfileSetting("PdfSettings.Signature.CertificateFile", Param.CertificateFile)
                pdfCreatorJob.SetProfileSetting("PdfSettings.Signature.SignaturePassword", Param.SignaturePassword)
                pdfCreatorJob.SetProfileSetting("PdfSettings.Signature.DisplaySignatureInDocument", "true")
            Else
                pdfCreatorJob.SetProfileSetting("PdfSettings.Signature.Enabled", "false")

            End If

            ' ConvertTo writes the job to Param.FileName. Both IsFinished and IsSuccessful must be
            ' True for the run to continue.
            pdfCreatorJob.ConvertTo(Param.FileName)

            If pdfCreatorJob.IsFinished = False OrElse pdfCreatorJob.IsSuccessful = False Then
                pdfCreatorJobQueue.ReleaseCom()
                m_IsFinshed = True
                m_ans = False
                ErrorString = "The print job did not finished Successfully !!!"
                WriteToFile(Param.LogFile, ErrorString)
                Exit Sub
            Else
                ' The queue is released before any signing or mail, so the COM object is not held
                ' while an external program or the mail send runs.
                pdfCreatorJobQueue.ReleaseCom()

                If Param.SignPdf = True And Param.SignWithPdfCreator = False Then
                    Dim psi As New System.Diagnostics.ProcessStartInfo(Param.SignProgram)
                    psi.WindowStyle = ProcessWindowStyle.Minimized
                    ' Always passes exactly five quoted arguments, even empty ones. For example,
                    ' parmOne = C:\out\ and parmTwo = x"y give "C:\out\\" "x\"y" followed by three
                    ' more quoted values.
                    psi.Arguments = """" + EscapeArgument(Param.parmOne) + """ """ + EscapeArgument(Param.parmTwo) + """ """ + EscapeArgument(Param.parmThree) + """ """ + EscapeArgument(Param.parmFour) + """ """ + EscapeArgument(Param.parmFive) + """"
                    ' The mail below and the finished flags wait for the signing program to
                    ' exit, and an exit code other than 0 fails the run.
                    Dim signProcess As Process = Process.Start(psi)
                    signProcess.WaitForExit()
                    If signProcess.ExitCode <> 0 Then
                        m_IsFinshed = True
                        m_ans = False
                        ErrorString = "The signing program ended with exit code " & signProcess.ExitCode
                        WriteToFile(Param.LogFile, ErrorString)
                        Exit Sub
                    End If
                End If
                If Param.SendMail = True Then
                    ' Mail is attempted only after conversion and any external signing have
                    ' succeeded; a failed send ends the run with the sender's ErrDesc.
                    Dim obj As New TelvoLio.EmailSender
                    If Not obj.vb6SendEmail(Param.MailAddressFrom, Param.MailAddressAlias, Param.MailAddressTo, Param.MailSendCopyToSender, Param.MailSubject, Param.MailBodyMessage, Param.MailAttachmentFile, Param.MailServer, Param.MailUserName, Param.MailUserPassword, Param.MailIsSSL, Param.MailIsBodyHtml, Param.MailServerPort, Param.MailReplayAddress) Then
                        m_IsFinshed = True
                        m_ans = False
                        ErrorString = obj.ErrDesc
                        WriteToFile(Param.LogFile, ErrorString)
                        Exit Sub
                    End If
                End If
                m_IsFinshed = True
                m_ans = True
            End If
        Catch ex As Exception
            ' ReleaseCom is called only if the queue object was created, because an exception from
            ' CreateObject leaves it Nothing.
            If bQueueCreated Then pdfCreatorJobQueue.ReleaseCom()
            ' On an exception, ErrorString holds its message; the details go to the log file.
            ErrorString = ex.Message
            m_SendToPrinter = False
            m_IsFinshed = True
            m_ans = False
            ' If the exception came before the default log path was set, LogFile may still be
            ' empty; the string overload's own Catch then drops the entry silently.
            WriteToFile(Param.LogFile, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Formats an exception as one line with a timestamp, the message and the stack trace, then
    ''' appends it through the string overload.
    ''' </summary>
    Private Sub WriteToFile(ByVal stLogFile As String, ByVal ex As Exception)
        Dim msg As String = DateTime.Now.ToString("dd/MM/yyy HH:mm:ss") & "==> CreatePdf.dll --> " _
                            & "Error Message->" & Convert.ToString(ex.Message) _
                            & " Error Stack->" & Convert.ToString(ex.StackTrace)
        WriteToFile(stLogFile, msg)

    End Sub
    ''' <summary>
    ''' Appends one line per call; FileMode.Append creates the file when missing. Any I/O failure is
    ''' swallowed, so logging can never fail the run.
    ''' </summary>
    Private Sub WriteToFile(ByVal stLogFile As String, ByVal stValue As String)
        Try
            Dim fileStream As New System.IO.FileStream(stLogFile, IO.FileMode.Append)
            ' The log is written in the iso-8859-8 encoding rather than UTF-8.
            Dim fileWriter As New System.IO.StreamWriter(fileStream, System.Text.Encoding.GetEncoding("iso-8859-8"))

            fileWriter.WriteLine(stValue)
            fileWriter.Close()
            fileStream.Close()
        Catch ex As Exception
            'if debuging try catch trap the error so we can see it
        End Try
    End Sub


End Class
