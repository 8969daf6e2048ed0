''' <summary>
''' Asks the GetAnySql web service for the lookup SQL of field emt01.mispar in format LAK, then
''' for its rows as a recordset.
''' </summary>
Module GetDataByWsExample
    Sub Run()
        Dim data As New GetDataByWs.GetDataByWs
        data.SetUrl("http://127.0.0.1:8091/service.asmx")
        Console.WriteLine(data.TestWsConnect())
        Console.WriteLine(data.SetConnect("backend", "backend", "backend"))
        Console.WriteLine(data.GetMaxRecToReturn())
        data.BuildIturitSqlNoTheard("1", "1", Date.Today.Year.ToString(), "LAK", "emt01.mispar")
        Console.WriteLine(data.SqlCmd)
        Dim rs As ADODB.Recordset = data.GetAdoFromAnySql(data.SqlCmd)
        rs.MoveFirst()
        While Not rs.EOF
            Console.WriteLine(rs.Fields(0).Value & " | " & rs.Fields(1).Value & " | " & rs.Fields(2).Value)
            rs.MoveNext()
        End While
    End Sub
End Module
