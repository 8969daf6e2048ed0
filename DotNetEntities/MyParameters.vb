''' <summary>
''' Holds a flat set of settings that other code fills in and reads back: a file name with display,
''' wait and log options, a value for PdfVer, signing choices with a certificate and password, five
''' free string slots, and the parts of an outgoing mail message. Every property is a plain get/set
''' over its own private field, with no validation, conversion or cross-checking between fields. No
''' constructor is declared, so a new instance starts with Nothing in every String, False in every
''' Boolean and 0 in each Integer until a setter runs.
''' </summary>
Public Class MyParameters
    ''' <summary>
    ''' Each field is read and written only through its matching property below; nothing else in the
    ''' class touches them.
    ''' </summary>
    Private m_FileName As String
    Private m_ShowFile As Boolean
    Private m_SecondsToWait As Integer
    Private m_LogFile As String
    Private m_PdfVer As Integer
    Private m_SignPdf As Boolean
    Private m_SignWithPdfCreator As Boolean
    Private m_SignProgram As String
    ''' <summary>
    ''' The five parm fields are independent slots; setting one never changes another.
    ''' </summary>
    Private m_parmOne As String
    Private m_parmTwo As String
    Private m_parmThree As String
    Private m_parmFour As String
    Private m_parmFive As String
    Private m_CertificateFile As String
    ''' <summary>
    ''' Kept exactly as set, like the mail password below; the class neither checks nor transforms
    ''' these values.
    ''' </summary>
    Private m_SignaturePassword As String
    Private m_SendMail As Boolean
    Private m_MailServer As String
    Private m_MailUserName As String
    Private m_MailUserPassword As String
    ''' <summary>
    ''' The port is held as text, so an empty or non-numeric string is stored unchanged and no
    ''' numeric range is checked here.
    ''' </summary>
    Private m_MailServerPort As String
    Private m_MailIsSSL As Boolean
    Private m_MailAddressFrom As String
    Private m_MailAddressAlias As String
    Private m_MailAddressTo As String
    Private m_MailReplayAddress As String
    Private m_MailSendCopyToSender As Boolean
    Private m_MailIsBodyHtml As Boolean
    Private m_MailSubject As String
    Private m_MailBodyMessage As String
    Private m_MailAttachmentFile As String

    ''' <summary>
    ''' SendMail is an independent flag: it can be True while MailServer, MailAddressTo and the
    ''' other mail fields are still Nothing, because no setter looks at any other field.
    ''' </summary>
    Public Property SendMail() As Boolean
        Get
            Return Me.m_SendMail
        End Get
        Set(ByVal value As Boolean)
            Me.m_SendMail = value
        End Set
    End Property

    Public Property MailServer() As String
        Get
            Return Me.m_MailServer
        End Get
        Set(ByVal value As String)
            Me.m_MailServer = value
        End Set
    End Property

    Public Property MailUserName() As String
        Get
            Return Me.m_MailUserName
        End Get
        Set(ByVal value As String)
            Me.m_MailUserName = value
        End Set
    End Property

    Public Property MailUserPassword() As String
        Get
            Return Me.m_MailUserPassword
        End Get
        Set(ByVal value As String)
            Me.m_MailUserPassword = value
        End Set
    End Property

    ''' <summary>
    ''' Returns whatever text was last assigned, or Nothing if the setter was never called.
    ''' </summary>
    Public Property MailServerPort() As String
        Get
            Return Me.m_MailServerPort
        End Get
        Set(ByVal value As String)
            Me.m_MailServerPort = value
        End Set
    End Property

    Public Property MailIsSSL() As Boolean
        Get
            Return Me.m_MailIsSSL
        End Get
        Set(ByVal value As Boolean)
            Me.m_MailIsSSL = value
        End Set
    End Property

    Public Property MailAddressFrom() As String
        Get
            Return Me.m_MailAddressFrom
        End Get
        Set(ByVal value As String)
            Me.m_MailAddressFrom = value
        End Set
    End Property

    Public Property MailAddressAlias() As String
        Get
            Return Me.m_MailAddressAlias
        End Get
        Set(ByVal value As String)
            Me.m_MailAddressAlias = value
        End Set
    End Property

    Public Property MailAddressTo() As String
        Get
            Return Me.m_MailAddressTo
        End Get
        Set(ByVal value As String)
            Me.m_MailAddressTo = value
        End Set
    End Property

    Public Property MailReplayAddress() As String
        Get
            Return Me.m_MailReplayAddress
        End Get
        Set(ByVal value As String)
            Me.m_MailReplayAddress = value
        End Set
    End Property

    Public Property MailSendCopyToSender() As Boolean
        Get
            Return Me.m_MailSendCopyToSender
        End Get
        Set(ByVal value As Boolean)
            Me.m_MailSendCopyToSender = value
        End Set
    End Property

    ''' <summary>
    ''' This only records the choice; MailBodyMessage is stored the same way whichever value this
    ''' flag holds.
    ''' </summary>
    Public Property MailIsBodyHtml() As Boolean
        Get
            Return Me.m_MailIsBodyHtml
        End Get
        Set(ByVal value As Boolean)
            Me.m_MailIsBodyHtml = value
        End Set
    End Property

    Public Property MailSubject() As String
        Get
            Return Me.m_MailSubject
        End Get
        Set(ByVal value As String)
            Me.m_MailSubject = value
        End Set
    End Property

    Public Property MailBodyMessage() As String
        Get
            Return Me.m_MailBodyMessage
        End Get
        Set(ByVal value As String)
            Me.m_MailBodyMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Only the path text is kept; assigning it does not open the file or check that it exists.
    ''' </summary>
    Public Property MailAttachmentFile() As String
        Get
            Return Me.m_MailAttachmentFile
        End Get
        Set(ByVal value As String)
            Me.m_MailAttachmentFile = value
        End Set
    End Property

    ''' <summary>
    ''' The parm properties are declared from Five down to One, but the order has no effect; each
    ''' maps only to the field with the same suffix.
    ''' </summary>
    Public Property parmFive() As String
        Get
            Return Me.m_parmFive
        End Get
        Set(ByVal Value As String)
            Me.m_parmFive = Value
        End Set
    End Property

    Public Property parmFour() As String
        Get
            Return Me.m_parmFour
        End Get
        Set(ByVal Value As String)
            Me.m_parmFour = Value
        End Set
    End Property

    Public Property parmThree() As String
        Get
            Return Me.m_parmThree
        End Get
        Set(ByVal Value As String)
            Me.m_parmThree = Value
        End Set
    End Property

    Public Property parmTwo() As String
        Get
            Return Me.m_parmTwo
        End Get
        Set(ByVal Value As String)
            Me.m_parmTwo = Value
        End Set
    End Property

    Public Property parmOne() As String
        Get
            Return Me.m_parmOne
        End Get
        Set(ByVal Value As String)
            Me.m_parmOne = Value
        End Set
    End Property

    ''' <summary>
    ''' SignWithPdfCreator and SignPdf are separate flags, and the class allows any combination of
    ''' the two, including this one True while SignPdf is False.
    ''' </summary>
    Public Property SignWithPdfCreator() As Boolean
        Get
            Return Me.m_SignWithPdfCreator
        End Get
        Set(ByVal Value As Boolean)
            Me.m_SignWithPdfCreator = Value
        End Set
    End Property

    Public Property SignProgram() As String
        Get
            Return Me.m_SignProgram
        End Get
        Set(ByVal Value As String)
            Me.m_SignProgram = Value
        End Set
    End Property


    Public Property SignaturePassword() As String
        Get
            Return Me.m_SignaturePassword
        End Get
        Set(ByVal Value As String)
            Me.m_SignaturePassword = Value
        End Set
    End Property

    ''' <summary>
    ''' Like the other path properties, this stores a string only; no file is read when it is set.
    ''' </summary>
    Public Property CertificateFile() As String
        Get
            Return Me.m_CertificateFile
        End Get
        Set(ByVal Value As String)
            Me.m_CertificateFile = Value
        End Set
    End Property


    Public Property SignPdf() As Boolean
        Get
            Return Me.m_SignPdf
        End Get
        Set(ByVal Value As Boolean)
            Me.m_SignPdf = Value
        End Set
    End Property

    Public Property ShowFile() As Boolean
        Get
            Return Me.m_ShowFile
        End Get
        Set(ByVal Value As Boolean)
            Me.m_ShowFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given with no trimming, so a value with surrounding spaces keeps them.
    ''' </summary>
    Public Property FileName() As String
        Get
            Return Me.m_FileName
        End Get
        Set(ByVal Value As String)
            Me.m_FileName = Value
        End Set
    End Property

    Public Property LogFile() As String
        Get
            Return Me.m_LogFile
        End Get
        Set(ByVal Value As String)
            Me.m_LogFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 until set, since an Integer field defaults to zero, and accepts any Integer
    ''' without a range check.
    ''' </summary>
    Public Property PdfVer() As Integer
        Get
            Return Me.m_PdfVer
        End Get
        Set(ByVal Value As Integer)
            Me.m_PdfVer = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the value as passed, so assigning -5 leaves SecondsToWait at -5; nothing
    ''' here bounds the count.
    ''' </summary>
    Public Property SecondsToWait() As Integer
        Get
            Return Me.m_SecondsToWait
        End Get
        Set(ByVal Value As Integer)
            Me.m_SecondsToWait = Value
        End Set
    End Property

End Class
