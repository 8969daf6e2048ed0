Imports DotNetEntities

''' <summary>
''' Makes a PDF from a document "printed" into the PDF printer's spool folder; with bSign, has the
''' printer sign it and mails it through the SMTP stand-in.
''' </summary>
Module DotNetEntitiesExample
    Sub Run(ByVal bSign As Boolean)
        Dim stSpool As String = If(Environment.GetEnvironmentVariable("PDFCREATOR_SPOOL"), "/tmp/pdf-spool")
        Dim stPdf As String = IO.Path.Combine(IO.Path.GetTempPath(), "example.pdf")
        Dim pdf As New CreatePdf
        If bSign Then
            pdf.CreateSignPdfFile(220, stPdf, False, 30, "", "/etc/ssl/private/signer.pfx", "pfx password", True, "localhost", "mailer", "secret", "2525", False,
                "sender@example.com", "Back end example", "first@example.com", "", False, False, "Signed PDF", "The signed PDF is attached.", stPdf)
        Else
            pdf.CreatePdfFile(220, stPdf, False, 30, "")
        End If
        While Not pdf.SendToPrinter And Not pdf.IsFinshed
            Threading.Thread.Sleep(100)
        End While
        Dim stDocument As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(stDocument, "A printed document.")
        IO.File.Move(stDocument, IO.Path.Combine(stSpool, IO.Path.GetFileName(stDocument)))
        While Not pdf.IsFinshed
            Threading.Thread.Sleep(100)
        End While
        Console.WriteLine(pdf.Ans)
        Console.WriteLine(pdf.ErrorString)
        Console.WriteLine(stPdf)
    End Sub
End Module
