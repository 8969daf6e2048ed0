' Stand-in for the GetAnySql web service, which isn't here: a small working replacement that serves
' its six SOAP 1.1 operations (namespace http://tempuri.org/) with HttpListener and runs the SQL it
' is given on MariaDB through MySqlConnector. Its settings are in App.config; its database is
' database.sql beside it.
Imports System.Configuration
Imports System.Data
Imports System.Net
Imports System.Xml
Imports System.Xml.Serialization
Imports MySqlConnector

Module Service
    Private Const Tempuri As String = "http://tempuri.org/"
    Private Const Soap As String = "http://schemas.xmlsoap.org/soap/envelope/"
    ' The connection that the last SetConnect opened, for the calls that follow from any client.
    Private m_ConnectionString As String

    Sub Main()
        Dim listener As New HttpListener
        listener.Prefixes.Add(ConfigurationManager.AppSettings("Listen"))
        listener.Start()
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Answer(context))
        Loop
    End Sub

    Private ReadOnly Property MaxRecordToReturn() As Integer
        Get
            Return CInt(ConfigurationManager.AppSettings("MaxRecordToReturn"))
        End Get
    End Property

    ''' <summary>Answers one SOAP request with the operation's result, or with a fault.</summary>
    Private Sub Answer(ByVal context As HttpListenerContext)
        Dim request As New XmlDocument
        request.Load(context.Request.InputStream)
        ' The operation is chosen by the name of the first element inside the SOAP body, and the
        ' SOAPAction header is never read, whereas an ASMX service routes requests by that header
        ' by default.
        Dim operation As XmlElement = CType(request.DocumentElement.SelectSingleNode("*[local-name()='Body']/*"), XmlElement)
        Dim result As Object = Nothing, stFault As String = Nothing
        Try
            result = Run(operation.LocalName, Function(stName) operation(stName, Tempuri).InnerText)
        Catch ex As Exception
            stFault = ex.Message
        End Try

        Dim response As HttpListenerResponse = context.Response
        response.ContentType = "text/xml; charset=utf-8"
        If stFault IsNot Nothing Then response.StatusCode = 500
        Using writer As XmlWriter = XmlWriter.Create(response.OutputStream, New XmlWriterSettings With {.Encoding = New Text.UTF8Encoding(False)})
            writer.WriteStartElement("soap", "Envelope", Soap)
            writer.WriteStartElement("soap", "Body", Soap)
            If stFault IsNot Nothing Then
                writer.WriteStartElement("soap", "Fault", Soap)
                writer.WriteElementString("faultcode", "soap:Server")
                writer.WriteElementString("faultstring", stFault)
                writer.WriteElementString("detail", "")
                writer.WriteEndElement()
            Else
                writer.WriteStartElement(operation.LocalName & "Response", Tempuri)
                Dim root As New XmlRootAttribute(operation.LocalName & "Result") With {.Namespace = Tempuri}
                Call New XmlSerializer(result.GetType(), root).Serialize(writer, result)
                writer.WriteEndElement()
            End If
        End Using
        response.Close()
    End Sub

    Private Function Run(ByVal stOperation As String, ByVal param As Func(Of String, String)) As Object
        Select Case stOperation
            Case "HelloWorld"
                Return "Hello World"
            Case "SetConnect"
                Return SetConnect(param("stDataBaseName"), param("stUser"), param("stPwd"))
            Case "GetTableFromAnySql"
                Return Query(param("SqlCmd"), MaxRecordToReturn)
            Case "GetAllRecFromAnySql"
                Return Query(param("SqlCmd"), 0)
            Case "GetsecondaryDb"
                Return ConfigurationManager.AppSettings("SecondaryDb")
            Case "GetMaxRecordToReturn"
                Return MaxRecordToReturn
        End Select
        Throw New ArgumentException("No operation " & stOperation)
    End Function

    Private Function SetConnect(ByVal stDataBaseName As String, ByVal stUser As String, ByVal stPwd As String) As Boolean
        Dim builder As New MySqlConnectionStringBuilder With {.Server = ConfigurationManager.AppSettings("DbHost"),
            .Database = stDataBaseName, .UserID = stUser, .Password = stPwd}
        Try
            Using connection As New MySqlConnection(builder.ConnectionString)
                connection.Open()
            End Using
        Catch ex As MySqlException
            Return False
        End Try
        m_ConnectionString = builder.ConnectionString
        Return True
    End Function

    ''' <summary>The rows of stSql, at most iMax of them unless iMax is 0.</summary>
    Private Function Query(ByVal stSql As String, ByVal iMax As Integer) As DataTable
        If m_ConnectionString Is Nothing Then Throw New InvalidOperationException("SetConnect first")
        Dim table As New DataTable("Table")
        Using adapter As New MySqlDataAdapter(stSql, m_ConnectionString)
            If iMax > 0 Then
                adapter.Fill(0, iMax, table)
            Else
                adapter.Fill(table)
            End If
        End Using
        Return table
    End Function
End Module
