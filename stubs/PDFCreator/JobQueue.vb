' Stand-in for the PDF printer's COM job queue ("PDFCreator.JobQueue", and "PDFCreatorBeta.JobQueue"
' for versions below 2.2), a host program that this machine does not have. CreateObject finds these
' classes by name in the program's folder. A print job is a file that a program drops into the
' spool folder PDFCREATOR_SPOOL (default /tmp/pdf-spool); converting it writes its content to the
' file named and keeps the profile settings that the job received in that file's name plus
' ".settings", one "name=value" a line.

Public Class JobQueue
    Private ReadOnly m_Spool As String = If(Environment.GetEnvironmentVariable("PDFCREATOR_SPOOL"), "/tmp/pdf-spool")

    Protected Overridable ReadOnly Property Name() As String
        Get
            Return "PDFCreator.JobQueue"
        End Get
    End Property

    Public Sub Initialize()
        IO.Directory.CreateDirectory(m_Spool)
    End Sub

    ''' <summary>True as soon as a print job is in the spool folder, False after iSeconds without one.</summary>
    Public Function WaitForJob(ByVal iSeconds As Integer) As Boolean
        Dim dtEnd As DateTime = DateTime.Now.AddSeconds(iSeconds)
        Do
            If IO.Directory.GetFiles(m_Spool).Length > 0 Then Return True
            Threading.Thread.Sleep(100)
        Loop While DateTime.Now < dtEnd
        Return False
    End Function

    ''' <summary>The oldest print job in the spool folder.</summary>
    Public Function NextJob() As PrintJob
        Dim stFiles As String() = IO.Directory.GetFiles(m_Spool)
        Array.Sort(stFiles, Function(a, b) IO.File.GetLastWriteTimeUtc(a).CompareTo(IO.File.GetLastWriteTimeUtc(b)))
        Return New PrintJob(stFiles(0), Name)
    End Function

    Public Sub ReleaseCom()
    End Sub
End Class

<System.Runtime.InteropServices.ProgId("PDFCreatorBeta.JobQueue")>
Public Class BetaJobQueue
    Inherits JobQueue

    Protected Overrides ReadOnly Property Name() As String
        Get
            Return "PDFCreatorBeta.JobQueue"
        End Get
    End Property
End Class

Public Class PrintJob
    Private ReadOnly m_SpoolFile As String
    Private ReadOnly m_Settings As New Text.StringBuilder
    Private m_IsFinished As Boolean

    Friend Sub New(ByVal stSpoolFile As String, ByVal stQueue As String)
        m_SpoolFile = stSpoolFile
        m_Settings.AppendLine("JobQueue=" & stQueue)
    End Sub

    Public ReadOnly Property IsFinished() As Boolean
        Get
            Return m_IsFinished
        End Get
    End Property

    Public ReadOnly Property IsSuccessful() As Boolean
        Get
            Return m_IsFinished
        End Get
    End Property

    Public Sub SetProfileSetting(ByVal stName As String, ByVal stValue As String)
        m_Settings.AppendLine(stName & "=" & stValue)
    End Sub

    Public Sub ConvertTo(ByVal stFileName As String)
        IO.File.Copy(m_SpoolFile, stFileName, True)
        IO.File.WriteAllText(stFileName & ".settings", m_Settings.ToString())
        IO.File.Delete(m_SpoolFile)
        m_IsFinished = True
    End Sub
End Class
