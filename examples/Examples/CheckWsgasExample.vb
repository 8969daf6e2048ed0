''' <summary>
''' Calls the GetAnySql web service through Service, whose Url comes from App.config, and once
''' asynchronously.
''' </summary>
Module CheckWsgasExample
    Sub Run()
        Dim service As New CheckWs.gas.Service
        Console.WriteLine(service.Url)
        Console.WriteLine(service.HelloWorld())
        Console.WriteLine(service.SetConnect("backend", "backend", "backend"))
        ' Columns are read by position, in the order of the SELECT.
        For Each row As DataRow In service.GetTableFromAnySql("SELECT mispar, eteur FROM emt01").Rows
            Console.WriteLine(row(0) & " | " & row(1))
        Next
        ' The completed handler runs on another thread when the reply arrives, and WaitOne below
        ' blocks Run until the handler calls Set, so the program cannot end before the
        ' asynchronous result is printed.
        Dim done As New Threading.ManualResetEvent(False)
        AddHandler service.GetTableFromAnySqlCompleted,
            Sub(sender, e)
                Console.WriteLine("GetTableFromAnySqlAsync: " & e.Result.Rows.Count & " rows")
                done.Set()
            End Sub
        service.GetTableFromAnySqlAsync("SELECT mispar FROM emt01")
        done.WaitOne()
    End Sub
End Module
