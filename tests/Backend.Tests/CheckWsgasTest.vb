Imports System.Web.Services.Protocols
Imports Xunit

' Service's Url comes from App.config: the GetAnySql stand-in that stubs/start starts.
<Collection("GetAnySql")>
Public Class CheckWsgasTest
    ''' <summary>
    ''' The calls run on one proxy in order. SetConnect comes before the query calls, so those
    ''' queries run against the backend database that the GetAnySql collection fixture loads.
    ''' </summary>
    <Fact>
    Public Sub ServiceRunsTheSixOperations()
        Dim service As New CheckWs.gas.Service
        Assert.Equal("Hello World", service.HelloWorld())
        Assert.True(service.SetConnect("backend", "backend", "backend"))
        ' seq_1_to_120 has 120 rows. GetTableFromAnySql returns 100, which matches
        ' GetMaxRecordToReturn below. GetAllRecFromAnySql returns all 120.
        Assert.Equal(100, service.GetTableFromAnySql("SELECT seq FROM seq_1_to_120").Rows.Count)
        Assert.Equal(120, service.GetAllRecFromAnySql("SELECT seq FROM seq_1_to_120").Rows.Count)
        Assert.Equal("backend_archive", service.GetsecondaryDb())
        Assert.Equal(100, service.GetMaxRecordToReturn())
        ' A query on a missing table reaches the client as a SoapException, not as an empty table.
        Assert.Throws(Of SoapException)(Function() service.GetTableFromAnySql("SELECT * FROM no_such_table"))
    End Sub

    <Fact>
    Public Sub AsyncCallRaisesItsCompletedEvent()
        Dim service As New CheckWs.gas.Service
        ' The completed event can fire on another thread, so the handler signals this event.
        ' WaitOne with 10000 ms fails the test instead of hanging if it never fires.
        Dim done As New Threading.ManualResetEvent(False)
        Dim stResult As String = Nothing
        AddHandler service.HelloWorldCompleted,
            Sub(sender, e)
                stResult = e.Result
                done.Set()
            End Sub
        service.HelloWorldAsync()
        Assert.True(done.WaitOne(10000))
        Assert.Equal("Hello World", stResult)
    End Sub
End Class
