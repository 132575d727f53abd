' Each test starts the built AtualizaCometNet.exe in its own folder, as a user does, and reads
' what it left in the database or in Log-Erros.txt.
Public Class Module1Testes

    ''' <summary>
    ''' The built AtualizaCometNet.exe and conexao_db.ini are both looked for in this folder, and
    ''' the exe runs with it as its working directory.
    ''' </summary>
    Private ReadOnly _pasta As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly _consultas As Consultas

    Public Sub New()
        Dim conexao = New ConexaoBancoDeDados(Nothing)
        ' The connection string is built from conexao_db.ini with pooling off, so each
        ' RetornaTabela call opens and closes its own connection.
        _consultas = New Consultas(New Sessao With {.ConexaoBancoDeDados = conexao.RetornaStringConexao(conexao.CarregaArquivo(IO.Path.Combine(_pasta, "conexao_db.ini")), False)})
    End Sub

    Private Sub Executar()
        ' WaitForExit has no timeout, so a run that never ends stops the test with it.
        Using processo = Process.Start(New ProcessStartInfo(IO.Path.Combine(_pasta, "AtualizaCometNet.exe")) With {.WorkingDirectory = _pasta, .UseShellExecute = False})
            processo.WaitForExit()
        End Using
    End Sub

    Private Function Modelos() As DataTable
        Return _consultas.RetornaTabela("SELECT * FROM equipamentos_modelos WHERE Marca = ? AND Modelo = ?", 0, False, "Comet", "F10/F20")
    End Function

    <Fact>
    Public Sub PrimeiraExecucaoIncluiOModeloEAsSeguintesRestauramAMesmaLinha()
        ' Removing every Comet row makes the next run the first one, so the exe has to insert the
        ' model.
        _consultas.RetornaTabela("DELETE FROM equipamentos_modelos WHERE Marca = ?", 0, False, "Comet")
        ' These are the expected values of every column after ID, in column order. Skip(1) drops
        ' ID from the row before comparing.
        Dim esperado = New Object() {"Comet", "F10/F20", "Comet\CmtConfig.exe /N", "Comet\CmtDigitais.exe /N", "Comet\CmtEnvio.exe /N",
            "Comet\CmtRegistros.exe /N", "CmtRegistros", True, "Comet\Registros.txt", 4, 20, 25, 10, 36, 5}

        Executar()
        Dim incluido = Modelos()
        Assert.Equal(1, incluido.Rows.Count)
        Assert.Equal(esperado, incluido.Rows(0).ItemArray.Skip(1))

        ' Setting HoraTamanho to 99 damages the row. The second run passes only if it puts back 5
        ' in that same row, with the same ID and no new row.
        _consultas.RetornaTabela("UPDATE equipamentos_modelos SET HoraTamanho = ? WHERE ID = ?", 0, False, 99, incluido.Rows(0)("ID"))
        Executar()
        Dim alterado = Modelos()
        Assert.Equal(1, alterado.Rows.Count)
        Assert.Equal(incluido.Rows(0).ItemArray, alterado.Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub FalhaEAnotadaEmLogErrosSemApagarAsAnteriores()
        Dim ini = IO.Path.Combine(_pasta, "conexao_db.ini")
        Dim log = IO.Path.Combine(_pasta, "Log-Erros.txt")
        ' Deleting the log first means only the entries from these two runs are counted.
        IO.File.Delete(log)
        ' With the settings file moved away each run fails. Finally puts the file back even when a
        ' run throws.
        IO.File.Move(ini, ini + ".bak")
        Try
            Executar()
            Executar()
        Finally
            IO.File.Move(ini + ".bak", ini)
        End Try
        ' Entries are split on lines of 30 dashes, and Skip(1) drops the text before the first
        ' one. For example, "A" + dashes + "B" + dashes + "C" gives the entries B and C. Two
        ' entries show that the second run added to the log instead of replacing it.
        Dim entradas = IO.File.ReadAllText(log).Split({New String("-"c, 30)}, StringSplitOptions.None).Skip(1)
        Assert.Equal(2, entradas.Count)
        Assert.All(entradas, Sub(entrada) Assert.Contains("conexao_db.ini", entrada))
    End Sub

End Class
