''' <summary>
''' Tests the wsSCIM and wsControle clients end to end against a local server process that answers
''' from files the test writes. xUnit creates a new instance for each Fact, so every test gets its
''' own WebServices server and data folder, and Dispose removes them afterwards. The constructor
''' points the scim client at that server. Each test writes its data with Put before making calls,
''' because the server reads the files after it has started.
''' </summary>
Public Class ClientTests
    Implements IDisposable

    Private ReadOnly web As New WebServices()
    Private ReadOnly scim As New wsSCIM.Service1()

    Public Sub New()
        scim.Url = web.Url("wsSCIM")
    End Sub

    <Fact>
    Public Sub ScimTextAnswersComeFromItsData()
        ' The stored version ends in a newline but the expected answer does not, so the line break
        ' must not reach the caller.
        web.Put("wsSCIM/versao.txt", "3.0.1" & vbLf)
        web.Put("wsSCIM/scripts/7.sql", "a")
        ' The expected newest script is "12", not "7", so scripts are ordered by number; as text,
        ' "7" would sort last.
        web.Put("wsSCIM/scripts/12.sql", "b")
        web.Put("wsSCIM/tabelas/2026-03-10.txt", "c")
        web.Put("wsSCIM/tabelas/2026-05-20.txt", "d")
        ' Each line holds a key, a semicolon and the answer, and the lookup returns the part after
        ' the semicolon for the matching key.
        web.Put("wsSCIM/usuarios.txt", "bG9naW4=;joana@escola.example" & vbLf & "b3V0cm8=;pedro@escola.example")
        Assert.Equal("3.0.1", scim.versao())
        Assert.Equal("12", scim.UltimoScript())
        Assert.Equal("20/05/2026", scim.UltimoSinc("01/04/2026"))
        ' Asking from the newest date itself gives an empty string, so only strictly later tables
        ' count; answers are in day/month/year form.
        Assert.Equal("", scim.UltimoSinc("20/05/2026"))
        Assert.Equal("pedro@escola.example", scim.RecuperaUsuarioArroba("b3V0cm8="))
    End Sub

    <Fact>
    Public Sub ScimByteAnswersComeWhole()
        ' Bytes 0, 255 and 200 do not form valid UTF-8 here, so an equal result shows the bytes
        ' pass through unchanged.
        Dim script As Byte() = {0, 255, 10, 200, 65}
        web.Put("wsSCIM/scripts/3.sql", script)
        web.Put("wsSCIM/tabelas/2026-01-05.bin", New Byte() {1, 2})
        web.Put("wsSCIM/tabelas/2026-02-05.bin", New Byte() {3, 4, 5})
        Assert.Equal(script, scim.BuscaAtualizacao("3"))
        ' A script number with no file gives Nothing, not an empty array or an exception.
        Assert.Null(scim.BuscaAtualizacao("4"))
        ' Only the later of the two table files comes back, whole.
        Assert.Equal(New Byte() {3, 4, 5}, scim.SincronizaTabelas("01/01/2026"))
    End Sub

    <Fact>
    Public Sub AsyncCallsEndInTheirCompletedEvent()
        web.Put("wsSCIM/versao.txt", "3.0.2")
        Dim done As New ManualResetEvent(False)
        ' Both handlers append to this list, so args(0) holds the versao result and args(1) the
        ' UltimoScript result, since the calls run one after the other.
        Dim args As New List(Of Object)
        AddHandler scim.versaoCompleted, Sub(sender, e)
                                             args.Add(e)
                                             done.Set()
                                         End Sub
        AddHandler scim.UltimoScriptCompleted, Sub(sender, e)
                                                   args.Add(e)
                                                   done.Set()
                                               End Sub
        scim.versaoAsync("estado")
        ' WaitOne returns False after ten seconds, which fails the test instead of hanging it.
        Assert.True(done.WaitOne(10000))
        Dim versao As wsSCIM.versaoCompletedEventArgs = args(0)
        Assert.Equal("3.0.2", versao.Result)
        Assert.Equal("estado", versao.UserState)
        ' Reset rearms the event so the second wait blocks until the second completion.
        done.Reset()
        ' This test writes no scripts folder, so this call is expected to fail and report the
        ' failure through Error.
        scim.UltimoScriptAsync()
        Assert.True(done.WaitOne(10000))
        Dim falha As wsSCIM.UltimoScriptCompletedEventArgs = args(1)
        Assert.NotNull(falha.Error)
        ' Reading Result of a failed call throws instead of returning a default.
        Assert.ThrowsAny(Of Exception)(Function() falha.Result)
    End Sub

    <Fact>
    Public Sub ControleCallsAnswerFromItsData()
        web.Put("wsControle/timeline_geral.txt", "geral 1")
        web.Put("wsControle/timeline_modulos.txt", "modulos 2")
        web.Put("wsControle/timeline_sistemas.txt", "sistemas 3")
        Dim controle As New wsControle.Service1()
        ' Before Url is set, the client carries its built-in address.
        Assert.Equal("http://localhost:8091/wsControle/Service1.asmx", controle.Url)
        controle.Url = web.Url("wsControle")
        Assert.Equal("geral 1", controle.TimeLineG())
        Assert.Equal("modulos 2", controle.TimeLineModulosG())
        Assert.Equal("sistemas 3", controle.TimeLineSistemasG())
        ' Only a non-empty answer is checked, because no file in the data folder fixes the
        ' connection test's reply.
        Assert.False(String.IsNullOrEmpty(controle.testaconexaoG()))
        Dim done As New ManualResetEvent(False)
        Dim result As String = Nothing
        AddHandler controle.TimeLineSistemasGCompleted, Sub(sender, e)
                                                             result = e.Result
                                                             done.Set()
                                                         End Sub
        controle.TimeLineSistemasGAsync()
        Assert.True(done.WaitOne(10000))
        Assert.Equal("sistemas 3", result)
    End Sub

    <Fact>
    Public Sub MovingFromLocalToRemoteDropsDefaultCredentialsUnlessSetExplicitly()
        Dim local As New wsSCIM.Service1()
        Assert.True(local.UseDefaultCredentials)
        local.Url = "http://servidor.example/wsSCIM/Service1.asmx"
        ' Moving to another host cleared the credentials flag that was on by default.
        Assert.False(local.UseDefaultCredentials)
        Dim explicito As New wsSCIM.Service1()
        explicito.UseDefaultCredentials = True
        explicito.Url = "http://servidor.example/wsSCIM/Service1.asmx"
        ' A flag set explicitly before the Url change survives it.
        Assert.True(explicito.UseDefaultCredentials)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        web.Dispose()
    End Sub
End Class
