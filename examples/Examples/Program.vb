''' <summary>
''' One example for each library, picked by the first argument. The examples use the stand-ins
''' that stubs/start starts.
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        Select Case If(args.Length > 0, args(0), "")
            Case "TelvoLio"
                TelvoLioExample.Run()
            Case "DotNetEntities"
                DotNetEntitiesExample.Run(args.Length > 1 AndAlso args(1) = "sign")
            Case "GetDataByWs"
                GetDataByWsExample.Run()
            Case "CheckWsgas"
                CheckWsgasExample.Run()
            Case Else
                Console.WriteLine("Usage: Examples.exe TelvoLio | DotNetEntities [sign] | GetDataByWs | CheckWsgas")
        End Select
    End Sub
End Module
