Imports MySql.Data.MySqlClient
Imports System.IO
Imports System.Web.Script.Serialization

''' <summary>
''' Downloads newer files from a MySQL table, writes them decompressed to disk and records the
''' installed versions in Versao.json.
''' </summary>
Public Class Atualizacao
    ''' <summary>
    ''' The connection string is built once in the constructor and reused by BuscarArquivos for its
    ''' query.
    ''' </summary>
    Private _conexaoBancoDados As String = ""

    Public Sub New()
        ' The server and the database password come from a local machine registry key opened
        ' read-only, while the user and database are fixed.
        Dim key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Automatiza", False)
        _conexaoBancoDados = "Server=" & key.GetValue("servidor_local") & ";User=root;Password=" & key.GetValue("senha_banco") & ";Database=atualizacoes;Connection Timeout=60;Default Command Timeout=120;SslMode = Preferred;"
    End Sub

    ''' <summary>
    ''' A missing Versao.json means every file starts at version 0. A file is installed only when it
    ''' is available and newer. For example, with local version 3, remote version 5 and Disponivel
    ''' true, the file is rewritten and the record becomes 5; a remote version of 3 leaves it
    ''' untouched.
    ''' </summary>
    Public Sub Atualizar()
        Dim versoes As New List(Of VersaoArquivo)
        If File.Exists("Versao.json") Then
            versoes = DesserializarArquivo()
        End If

        Dim arquivos As List(Of Arquivo) = BuscarArquivos()

        For Each arquivoAtual As Arquivo In arquivos
            Dim versao As VersaoArquivo = versoes.FirstOrDefault(Function(v) v.Nome = arquivoAtual.Nome)

            If versao Is Nothing Then
                ' A file seen for the first time is recorded at version 0, so it enters
                ' Versao.json even when it is not installed in this run.
                versao = New VersaoArquivo() With {.Nome = arquivoAtual.Nome, .Versao = 0}
                versoes.Add(versao)
            End If

            If arquivoAtual.Disponivel AndAlso versao.Versao < arquivoAtual.Versao Then
                ' The folder is created first because the output FileStream in SalvarArquivo needs
                ' the directory to exist; an empty directory means the working folder.
                If Not String.IsNullOrEmpty(arquivoAtual.Diretorio) Then
                    If Not Directory.Exists(arquivoAtual.Diretorio) Then
                        Directory.CreateDirectory(arquivoAtual.Diretorio)
                    End If
                End If
                SalvarArquivo(arquivoAtual.Nome, arquivoAtual.Arquivo)
                ' The record advances only after the write returns, and an exception stops
                ' Atualizar before SerializarArquivo runs, leaving Versao.json as it was.
                versao.Versao = arquivoAtual.Versao
            End If
        Next

        ' The whole list is rewritten, including the new entries at version 0.
        SerializarArquivo(versoes)
    End Sub

    ''' <summary>
    ''' The gzip bytes are first written to the scratch file ArqTemp in the working folder, then
    ''' decompressed into Nome, which overwrites any existing file; any failure surfaces as an
    ''' exception.
    ''' </summary>
    Private Function SalvarArquivo(ByVal Nome As String, ByVal Arquivo As Byte()) As Boolean
        If File.Exists("ArqTemp") Then
            File.Delete("ArqTemp")
        End If

        Using oWrite As New IO.FileStream("ArqTemp", IO.FileMode.Create, IO.FileAccess.ReadWrite)
            oWrite.Write(Arquivo, 0, Arquivo.Length)
            oWrite.Close()
        End Using

        Using sourcefile As New IO.FileStream("ArqTemp", IO.FileMode.Open, IO.FileAccess.ReadWrite)
            Using OutFile As New IO.FileStream(Nome, IO.FileMode.Create, IO.FileAccess.Write)
                ' Passing leaveOpen as True leaves sourcefile open so that its own Using block
                ' disposes it.
                Using Decompress As New IO.Compression.GZipStream(sourcefile, IO.Compression.CompressionMode.Decompress, True)
                    Dim buffer As Byte() = New Byte(4096) {}
                    Dim nRead As Integer

                    Do
                        ' Read returns 0 only at the end of the stream, which ends the copy;
                        ' shorter reads write just nRead bytes.
                        nRead = Decompress.Read(buffer, 0, 4096)

                        If nRead = 0 Then
                            Exit Do
                        End If

                        OutFile.Write(buffer, 0, nRead)
                    Loop

                    Return True
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Every row is loaded except the updater executable itself, so Atualizar never rewrites that
    ''' file.
    ''' </summary>
    Private Function BuscarArquivos() As List(Of Arquivo)
        Dim arquivos As New List(Of Arquivo)

        Using cn As New MySqlConnection(_conexaoBancoDados)
            cn.Open()

            ' Nome joins the directory and the file name, adding a backslash only when the
            ' directory is non-empty and lacks one: 'bin' and 'a.dll' give 'bin\a.dll', and '' and
            ' 'a.dll' give 'a.dll'.
            Dim rs As MySqlDataReader = New MySqlCommand("SELECT 
                                            CONCAT(arcoDiretorio, IF(arcoDiretorio = '' OR SUBSTRING(arcoDiretorio, -1, 1) = '\\', '', '\\'), arcoNome) AS Nome,
                                            arcoVersao AS Versao,
                                            arcoArquivo AS Arquivo,
                                            arcoDiretorio AS Diretorio,
                                            arcoData AS Data,
                                            arcoDisponivel AS Disponivel
                                        FROM
                                            atualizacoes.arquivos_melbebex
                                        WHERE
                                            arcoNome <> 'Atualizar_Melbebex.exe';", cn).ExecuteReader()

            If rs.HasRows Then
                While rs.Read
                    Dim novoArquivo As New Arquivo() With {
                        .Nome = rs.GetString("Nome"),
                        .Versao = rs.GetInt32("Versao"),
                        .Arquivo = RecuperarArquivo(rs, 2),
                        .Data = rs.GetDateTime("Data"),
                        .Diretorio = rs.GetString("Diretorio"),
                        .Disponivel = rs.GetBoolean("Disponivel")
                    }
                    arquivos.Add(novoArquivo)
                End While
            End If

            cn.Close()
        End Using

        Return arquivos
    End Function

    Public Function RecuperarArquivo(ByVal rs As IDataReader, ByVal index As Integer) As Object
        ' Calling GetBytes with a null buffer returns the field length, which sizes the array
        ' before the second call copies the bytes; a length of 1000 gives indices 0 to 999.
        Dim tamanho As Integer = rs.GetBytes(index, 0, Nothing, 0, 0)
        Dim retorno(tamanho - 1) As Byte
        rs.GetBytes(index, 0, retorno, 0, tamanho)
        Return retorno
    End Function

    Private Sub SerializarArquivo(ByVal arquivosVersao As List(Of VersaoArquivo))
        Dim oJavascriptserialize As New JavaScriptSerializer()
        Using oWriter = New StreamWriter("Versao.json", False)
            oWriter.WriteLine(oJavascriptserialize.Serialize(arquivosVersao))
        End Using
    End Sub

    Private Function DesserializarArquivo() As List(Of VersaoArquivo)
        Dim oJavascriptserialize As New JavaScriptSerializer()
        Dim dados As String = ""
        Using oReader = New StreamReader("Versao.json")
            dados = oReader.ReadToEnd()
        End Using

        ' The JSON is expected to hold a list of Nome and Versao objects, as written by
        ' SerializarArquivo.
        Return oJavascriptserialize.Deserialize(Of List(Of VersaoArquivo))(dados)
    End Function
End Class
