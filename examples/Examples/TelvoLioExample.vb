Imports TelvoLio

''' <summary>Sends one message with an alias, two recipients and an attachment.</summary>
Module TelvoLioExample
    Sub Run()
        Dim stAttachment As String = IO.Path.Combine(IO.Path.GetTempPath(), "example-attachment.txt")
        ' The file must exist before sending, because EmailSender opens each attachment path and a
        ' missing file fails the whole send.
        IO.File.WriteAllText(stAttachment, "An attached file.")
        Dim sender As New EmailSender
        Dim bSent As Boolean = sender.vb6SendEmail("sender@example.com", "Back end example", "first@example.com,second@example.com", False,
            "Example message", "Sent by the TelvoLio example.", stAttachment, "localhost", "mailer", "secret", False, False, 2525, "")
        Console.WriteLine(bSent)
        ' ErrDesc holds the success text on True, or the exception text on False.
        Console.WriteLine(sender.ErrDesc)
    End Sub
End Module
