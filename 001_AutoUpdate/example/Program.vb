' Calls every operation of both clients once, and TimeLineG once more through its Async call and
' Completed event, against the addresses that App.config gives.
Module Program
    Sub Main()
        ' Each call below is a blocking request, and a failure throws out of Main, so no later
        ' call runs.
        Dim scim As New AutoUpdate.wsSCIM.Service1()
        Console.WriteLine("wsSCIM at " & scim.Url)
        Console.WriteLine("versao: " & scim.versao())
        ' The newest script name is passed straight back to BuscaAtualizacao, so that call fetches
        ' the newest script.
        Dim ultimo As String = scim.UltimoScript()
        Console.WriteLine("UltimoScript: " & ultimo)
        ' BuscaAtualizacao and SincronizaTabelas answer with bytes, which are decoded as UTF-8
        ' only for printing.
        Console.WriteLine("BuscaAtualizacao(" & ultimo & "): " & Encoding.UTF8.GetString(scim.BuscaAtualizacao(ultimo)))
        Console.WriteLine("UltimoSinc(01/01/2026): " & scim.UltimoSinc("01/01/2026"))
        Console.WriteLine("SincronizaTabelas(01/01/2026): " & Encoding.UTF8.GetString(scim.SincronizaTabelas("01/01/2026")))
        Console.WriteLine("RecuperaUsuarioArroba(c2VjcmV0YXJpYQ==): " & scim.RecuperaUsuarioArroba("c2VjcmV0YXJpYQ=="))

        Dim controle As New AutoUpdate.wsControle.Service1()
        Console.WriteLine("wsControle at " & controle.Url)
        Console.WriteLine("TimeLineG: " & controle.TimeLineG())
        Console.WriteLine("TimeLineModulosG: " & controle.TimeLineModulosG())
        Console.WriteLine("TimeLineSistemasG: " & controle.TimeLineSistemasG())
        Console.WriteLine("testaconexaoG: " & controle.testaconexaoG())

        ' The Completed event is raised on another thread, so Main blocks on this until the
        ' handler has run; without the wait, Main could return before anything is printed.
        Dim done As New ManualResetEvent(False)
        AddHandler controle.TimeLineGCompleted,
            Sub(sender, e)
                If e.Error Is Nothing Then Console.WriteLine("TimeLineGCompleted: " & e.Result) Else Console.WriteLine("TimeLineGCompleted, error: " & e.Error.Message)
                ' Set runs on both the success and the error path, so a failed call does not leave
                ' Main waiting.
                done.Set()
            End Sub
        controle.TimeLineGAsync()
        done.WaitOne()
    End Sub
End Module
