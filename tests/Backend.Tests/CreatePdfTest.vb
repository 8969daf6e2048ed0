Imports DotNetEntities
Imports Xunit

' Runs CreatePdf on the PDF printer's stand-in (stubs/PDFCreator), which lands in this folder, and
' mails through the SMTP stand-in that stubs/start starts.
Public Class CreatePdfTest
    ''' <summary>
    ''' This must name the same folder that the printer's JobQueue reads, so it takes
    ''' PDFCREATOR_SPOOL with the same default. A job dropped anywhere else is never picked up.
    ''' </summary>
    Private Shared ReadOnly Spool As String = Setting("PDFCREATOR_SPOOL", "/tmp/pdf-spool")
    ''' <summary>
    ''' Each test instance gets its own folder, named by a fresh GUID, so the PDF, settings and log
    ''' files of different tests never collide. The space in the PDF name exercises file names with
    ''' spaces.
    ''' </summary>
    Private ReadOnly m_Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly m_Pdf As String = IO.Path.Combine(m_Folder, "out file.pdf")
    Private ReadOnly m_Log As String = IO.Path.Combine(m_Folder, "log.txt")

    ''' <summary>
    ''' Polls condition every 100 ms up to 100 times, about ten seconds. On timeout it fails the
    ''' test instead of blocking forever.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        For i As Integer = 1 To 100
            If condition() Then Return
            Threading.Thread.Sleep(100)
        Next
        Throw New Xunit.Sdk.XunitException("Timed out")
    End Sub

    ''' <summary>Prints stContent, as a program would, once the queue waits, then waits for the job to end.</summary>
    Private Shared Sub Print(ByVal pdf As CreatePdf, ByVal stContent As String)
        ' SendToPrinter must be true before the job file appears, so the queue is already waiting
        ' for it.
        WaitFor(Function() pdf.SendToPrinter)
        ' The content is written under the temp path first and then moved into the spool. The
        ' queue, which polls the folder, therefore only sees the file once its content is
        ' complete.
        Dim stJob As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(stJob, stContent)
        IO.File.Move(stJob, IO.Path.Combine(Spool, IO.Path.GetFileName(stJob)))
        ' IsFinshed is spelled as the class has it. Ans is only read after it turns true.
        WaitFor(Function() pdf.IsFinshed)
    End Sub

    ''' <summary>
    ''' PrintJob.ConvertTo writes the settings next to the PDF, one name=value line each, in the
    ''' order they were set. The JobQueue line is always first.
    ''' </summary>
    Private Function Settings() As String()
        Return IO.File.ReadAllLines(m_Pdf & ".settings")
    End Function

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub CreatePdfFileWritesThePdfWithOpenViewerFollowingShowFile(ByVal bShowFile As Boolean)
        Dim pdf As New CreatePdf
        pdf.CreatePdfFile(220, m_Pdf, bShowFile, 10, m_Log)
        Print(pdf, "printed document")

        Assert.True(pdf.Ans)
        Assert.Equal("printed document", IO.File.ReadAllText(m_Pdf))
        ' The expected order is the queue name that PrintJob records, then the settings the run
        ' makes. OpenViewer follows bShowFile, written in lower case.
        Assert.Equal({"JobQueue=PDFCreator.JobQueue", "OutputFormat=Pdf", "OpenViewer=" & bShowFile.ToString().ToLower(), "PdfSettings.Signature.Enabled=false"}, Settings())
    End Sub

    <Fact>
    Public Sub CreateSignPdfFileHandsTheCertificateToTheJobAndMailsThePdf()
        Dim stTo As String = NewAddress()
        Dim pdf As New CreatePdf
        pdf.CreateSignPdfFile(220, m_Pdf, False, 10, m_Log, "/certs/signer.pfx", "pfx password", True, Server, User, Password, Port.ToString(), False,
            "from@example.com", "Signer", stTo, "", False, False, "Signed PDF", "Attached.", m_Pdf)
        Print(pdf, "document to sign")

        Assert.True(pdf.Ans)
        ' Skip(3) drops the JobQueue, OutputFormat and OpenViewer lines, leaving the four
        ' signature settings in the order they are set.
        Assert.Equal({"PdfSettings.Signature.Enabled=true", "PdfSettings.Signature.CertificateFile=/certs/signer.pfx", "PdfSettings.Signature.SignaturePassword=pfx password", "PdfSettings.Signature.DisplaySignatureInDocument=true"}, Settings().Skip(3))
        Dim stRaw As String = Received(stTo)
        ' The attachment is named after the PDF's file name, quoted because the name has a space.
        ' The converted PDF is a byte copy of the job, so its base64 is that of the printed text.
        Assert.Contains("filename=""out file.pdf""", stRaw)
        Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("document to sign")), stRaw)

        ' A mail that can't be sent fails the run. Under Mono the mailed PDF stays open (README).
        pdf.CreateSignPdfFile(220, m_Pdf & "2", False, 10, m_Log, "/certs/signer.pfx", "pfx password", True, Server, User, "wrong", Port.ToString(), False,
            "from@example.com", "Signer", NewAddress(), "", False, False, "Signed PDF", "Attached.", m_Pdf & "2")
        Print(pdf, "document to sign")
        ' The wrong SMTP password makes the mail fail. The run must then report Ans false with an
        ' error text, even though the conversion itself succeeds.
        Assert.False(pdf.Ans)
        Assert.NotEqual("", pdf.ErrorString)
    End Sub

    <Fact>
    Public Sub CreatePdfFileAndSignItStartsTheSigningProgramWithFiveArgumentsAndMailsTheSignedPdf()
        Dim stArgs As String = IO.Path.Combine(m_Folder, "args.txt")
        Dim stProgram As String = IO.Path.Combine(m_Folder, "sign.sh")
        ' The script sleeps one second, writes each argument on its own line to args.txt, then
        ' appends " signed" to the file named by its first argument. That lets the mailed PDF show
        ' whether signing finished before mailing.
        IO.File.WriteAllText(stProgram, "#!/bin/sh" & vbLf & "sleep 1; printf '%s\n' ""$@"" > """ & stArgs & """; printf ' signed' >> ""$1""" & vbLf)
        ' Process.Start does not set the executable bit on the written script, so chmod runs first
        ' and is awaited.
        Process.Start("chmod", "+x """ & stProgram & """").WaitForExit()
        ' The quotes, spaces and trailing backslash check that the argument reaches the program as
        ' one intact argument.
        Dim stTricky As String = "C:\my ""signed"" files\"
        Dim stTo As String = NewAddress()
        Dim pdf As New CreatePdf
        pdf.CreatePdfFileAndSignIt(220, m_Pdf, False, 10, m_Log, stProgram, m_Pdf, stTricky, "", "four", Nothing,
            True, Server, User, Password, Port.ToString(), False, "from@example.com", "", stTo, "", False, False, "Signed PDF", "Attached.", m_Pdf)
        Print(pdf, "document")

        Assert.True(pdf.Ans)
        Assert.Contains("PdfSettings.Signature.Enabled=false", Settings())
        ' Five lines are expected: the empty string and Nothing each arrive as an empty argument,
        ' in their positions.
        Assert.Equal({m_Pdf, stTricky, "", "four", ""}, IO.File.ReadAllLines(stArgs))
        ' "document signed" in base64 shows that the mail carries the PDF after the script changed
        ' it, not the unsigned copy.
        Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("document signed")), Received(stTo))

        ' A signing program that fails fails the run. Under Mono the mailed PDF stays open (README).
        pdf.CreatePdfFileAndSignIt(220, m_Pdf & "2", False, 10, m_Log, "/bin/false", "", "", "", "", "",
            False, "", "", "", "", False, "", "", "", "", False, False, "", "", "")
        ' /bin/false exits nonzero. The run must fail, and its error text must be the log's only
        ' line.
        Print(pdf, "document")
        Assert.False(pdf.Ans)
        Assert.Equal({pdf.ErrorString}, IO.File.ReadAllLines(m_Log))
    End Sub

    <Fact>
    Public Sub NoJobWithinSecondsToWaitFailsAndLogs()
        Dim pdf As New CreatePdf
        ' With seconds to wait set to 1 and no job dropped, the queue times out. No conversion
        ' happens, so no PDF file is written.
        pdf.CreatePdfFile(220, m_Pdf, False, 1, m_Log)
        WaitFor(Function() pdf.IsFinshed)

        Assert.False(pdf.Ans)
        Assert.StartsWith("The print job did not reach the queue within", pdf.ErrorString)
        Assert.Equal({pdf.ErrorString}, IO.File.ReadAllLines(m_Log))
        Assert.False(IO.File.Exists(m_Pdf))

        ' A second run on the same instance is not finished until its own job ends.
        pdf.CreatePdfFile(220, m_Pdf, False, 10, m_Log)
        ' This is checked right after the second start. IsFinshed must be reset by the new run and
        ' not stay true from the timed-out one.
        Assert.False(pdf.IsFinshed)
        Print(pdf, "document")
        Assert.True(pdf.Ans)
    End Sub

    <Fact>
    Public Sub PdfVerBelow220TakesTheBetaQueue()
        Dim pdf As New CreatePdf
        ' 219 is below 220, so the job goes to the PDFCreatorBeta.JobQueue class, whose name
        ' PrintJob writes as the first settings line.
        pdf.CreatePdfFile(219, m_Pdf, False, 10, m_Log)
        Print(pdf, "document")

        Assert.True(pdf.Ans)
        Assert.Equal("JobQueue=PDFCreatorBeta.JobQueue", Settings()(0))
    End Sub
End Class
