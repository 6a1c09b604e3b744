Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports MySql.Data.MySqlClient
Imports Xunit

' Each test empties atualizacoes.arquivos_melbebex and works in a new folder, as the updater
' does in the folder that it updates; xunit runs the tests of one class one after another.
Public Class AtualizacaoTests
    Implements IDisposable

    ''' <summary>
    ''' Path.GetRandomFileName gives a fresh folder name under the temp directory for each test
    ''' class instance, so leftovers from one test never reach another.
    ''' </summary>
    Private ReadOnly pasta As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private Shared ReadOnly chave As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Automatiza")
    Private ReadOnly conexao As String = "Server=" & chave.GetValue("servidor_local") &
        ";User=root;Password=" & chave.GetValue("senha_banco") & ";Database=atualizacoes;SslMode=none;"

    Public Sub New()
        Directory.CreateDirectory(pasta)
        ' Emptying the table first means the updater sees only the rows this test publishes.
        Executar("DELETE FROM arquivos_melbebex")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The second test makes pasta the current directory, so Dispose moves the process out of
        ' it before deleting it recursively.
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Directory.Delete(pasta, True)
    End Sub

    Private Sub Executar(sql As String, ParamArray valores As Object())
        Using cn As New MySqlConnection(conexao)
            cn.Open()
            Dim cmd As New MySqlCommand(sql, cn)
            For i = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, valores(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Content is gzipped unless compactar is False, which stores the raw bytes so a test can
    ''' publish a file that is not gzip. REPLACE lets a test publish the same name again with new
    ''' content or version.
    ''' </summary>
    Private Sub Publicar(nome As String, diretorio As String, versao As Integer, conteudo As String, Optional compactar As Boolean = True, Optional disponivel As Boolean = True)
        Dim arquivo As Byte() = Encoding.UTF8.GetBytes(conteudo)
        If compactar Then
            Using saida As New MemoryStream()
                Using gzip As New GZipStream(saida, CompressionMode.Compress)
                    gzip.Write(arquivo, 0, arquivo.Length)
                End Using
                ' ToArray runs after the GZipStream is disposed, so the gzip footer is already
                ' written; MemoryStream.ToArray still works after the stream is closed.
                arquivo = saida.ToArray()
            End Using
        End If
        Executar("REPLACE INTO arquivos_melbebex (arcoNome, arcoDiretorio, arcoVersao, arcoArquivo, arcoDisponivel) VALUES (@p0, @p1, @p2, @p3, @p4)",
                 nome, diretorio, versao, arquivo, disponivel)
    End Sub

    Private Function Iniciar(programa As String, argumentos As String) As Process
        ' With UseShellExecute False the program runs directly, and WorkingDirectory makes the
        ' child process work inside pasta.
        Return Process.Start(New ProcessStartInfo(programa, argumentos) With {.WorkingDirectory = pasta, .UseShellExecute = False})
    End Function

    ''' <summary>
    ''' CodeBase is a file URI; LocalPath turns it into a filesystem path that can be passed to mono
    ''' and read as bytes.
    ''' </summary>
    Private Shared ReadOnly executavel As String = New Uri(GetType(Atualizacao).Assembly.CodeBase).LocalPath

    Private Function IniciarAtualizador() As Process
        Return Iniciar("mono", """" & executavel & """")
    End Function

    Private Function Ler(ParamArray caminho As String()) As String
        Return File.ReadAllText(Path.Combine(pasta, Path.Combine(caminho)))
    End Function

    <Fact>
    Public Sub IniciarEncerraOsProgramasAtualizaAPastaESai()
        Publicar("leia.txt", "", 1, "ola")
        Dim programas As New List(Of Process)
        For Each nome In {"Automatiza.Monitor", "MelbeBex.UI.WF"}
            ' Copies of /bin/sleep under these names give running processes with those names for
            ' 120 seconds, and the test expects each of them to end within 5 seconds of the
            ' updater's exit.
            File.Copy("/bin/sleep", Path.Combine(pasta, nome))
            programas.Add(Iniciar(Path.Combine(pasta, nome), "120"))
        Next

        Using atualizador = IniciarAtualizador()
            Assert.True(atualizador.WaitForExit(60000))
            Assert.Equal(0, atualizador.ExitCode)
        End Using

        Assert.All(programas, Sub(p) Assert.True(p.WaitForExit(5000)))
        Assert.Equal("ola", Ler("leia.txt"))
        Assert.Contains("""leia.txt""", Ler("Versao.json"))

        ' The database password comes from the registry; the shipped program does not hold it.
        Dim binario = File.ReadAllBytes(executavel)
        For Each inicio In {0, 1}
            ' Decoding as UTF-16 from byte offsets 0 and 1 covers both byte alignments, so the
            ' password is searched for wherever it might sit in the file.
            Assert.DoesNotContain(chave.GetValue("senha_banco"), Encoding.Unicode.GetString(binario, inicio, binario.Length - inicio))
        Next
    End Sub

    <Fact>
    Public Sub AtualizarGravaSoOQueCresceuEDeixaOProprioAtualizador()
        ' Atualizar runs inside the test process, so the current directory, not a
        ' WorkingDirectory, points it at pasta.
        Directory.SetCurrentDirectory(pasta)
        Publicar("leia.txt", "", 1, "ola")
        Publicar("p.dll", "plugins", 2, "plugin")
        ' Published at version 9 under the updater's own name, this file must still not be written
        ' to pasta.
        Publicar("Atualizar_Melbebex.exe", "", 9, "proprio")

        Dim tarefa As New Atualizacao()
        tarefa.Atualizar()

        Assert.Equal("ola", Ler("leia.txt"))
        Assert.Equal("plugin", Ler("plugins", "p.dll"))
        Assert.False(File.Exists(Path.Combine(pasta, "Atualizar_Melbebex.exe")))
        ' The JSON holds directory and name joined by a backslash, which is escaped as \\ in JSON.
        Assert.Equal("[{""Nome"":""leia.txt"",""Versao"":1},{""Nome"":""plugins\\p.dll"",""Versao"":2}]", Ler("Versao.json").Trim())

        ' The local edit stays because leia.txt is republished at the same version 1, and only
        ' p.dll grows from 2 to 3.
        File.WriteAllText(Path.Combine(pasta, "leia.txt"), "local")
        Publicar("leia.txt", "", 1, "ola de novo")
        Publicar("p.dll", "plugins", 3, "plugin 3")
        ' This row is marked unavailable, so novo.txt must not be written.
        Publicar("novo.txt", "", 1, "indisponivel", disponivel:=False)
        tarefa.Atualizar()

        Assert.False(File.Exists(Path.Combine(pasta, "novo.txt")))
        Assert.Equal("local", Ler("leia.txt"))
        Assert.Equal("plugin 3", Ler("plugins", "p.dll"))
        Assert.Contains("""Versao"":3", Ler("Versao.json"))
    End Sub

    <Fact>
    Public Sub ArquivoQueNaoEGzipMostraOErroEEncerraSemGravarVersao()
        Publicar("a.txt", "", 1, "bom")
        Publicar("b.txt", "", 1, "nao e gzip", compactar:=False)

        Using atualizador = IniciarAtualizador()
            ' The message box is titled "Atualização"; Return presses its OK.
            Assert.True(Iniciar("xdotool", "search --sync --name ""^Atualiza.*o$"" key --window %1 Return").WaitForExit(30000))
            Assert.True(atualizador.WaitForExit(30000))
            Assert.Equal(0, atualizador.ExitCode)
        End Using

        Assert.Equal("bom", Ler("a.txt"))
        ' The valid a.txt is written, but the gzip error leaves no Versao.json behind.
        Assert.False(File.Exists(Path.Combine(pasta, "Versao.json")))
    End Sub
End Class
