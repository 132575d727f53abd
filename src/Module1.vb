' Creates or updates one equipment model record for a fixed brand and model, filling in its
' program paths and record-field positions. Main first fills a Sessao with the app folder, the
' database type and connection string read from conexao_db.ini, and the system type. It then
' builds the data classes on that session, loads user 1 and searches for an existing model row. An
' insert or update follows, depending on whether an ID was found. Any exception is appended to
' Log-Erros.txt in the app folder.
Imports Galnelia.Comum

Module Module1

    Sub Main()

        Try

            Dim local = New Sessao()
            Dim modelo = New EquipamentosModelos.stuMODELO()

            Dim conexaoBancoDados = New ConexaoBancoDeDados(local)

            ' The trailing backslash lets the ini file name and the executable names below be
            ' appended directly to form full paths.
            local.CaminhoApp = My.Application.Info.DirectoryPath + "\"
            Dim configBanco = conexaoBancoDados.CarregaArquivo(local.CaminhoApp + "conexao_db.ini")
            local.TipoBancoDeDados = configBanco.TipoBancoDados
            local.ConexaoBancoDeDados = conexaoBancoDados.RetornaStringConexao(configBanco, False)
            local.TipoSistema = VerificarTipoSistema(local.CaminhoApp)

            Dim usuarios = New Usuarios(local)
            Dim consultas = New Consultas(local)
            Dim equipamentosModelos = New EquipamentosModelos(local)

            usuarios.LocalizarUsuario(1, local.DadosUsuario)

            Dim tabela = consultas.RetornaTabela("SELECT ID FROM equipamentos_modelos WHERE MARCA = 'Comet' AND MODELO = 'F10/F20'", 0, False)
            ' When no row matches, modelo.ID is not assigned here, so the later ID = 0 test
            ' chooses an insert.
            If tabela.Rows.Count <> 0 Then
                modelo.ID = CInt(tabela.Rows(0).Item(0))
                equipamentosModelos.LocalizarModelo(modelo.ID, modelo)
            End If
            tabela.Dispose()

            ' These assignments run after LocalizarModelo, so the fixed values overwrite whatever
            ' was loaded, in both the insert and the update case.
            modelo.Marca = "Comet"
            modelo.Modelo = "F10/F20"
            modelo.ProgramaConfiguracao = "Comet\CmtConfig.exe /N"
            modelo.ProgramaDigitais = "Comet\CmtDigitais.exe /N"
            modelo.ProgramaEnvio = "Comet\CmtEnvio.exe /N"
            modelo.ProgramaColeta = "Comet\CmtRegistros.exe /N"
            modelo.NomeJanelaColeta = "CmtRegistros"
            modelo.BuscaDiretorio = True
            modelo.NomeArquivoColeta = "Comet\Registros.txt"
            ' Each field is given as a start position and a length; the date (25, length 10) and
            ' hour (36, length 5) ranges do not overlap.
            modelo.MatriculaInicio = 4
            modelo.MatricualTamanho = 20
            modelo.DataInicio = 25
            modelo.DataTamanho = 10
            modelo.HoraInicio = 36
            modelo.HoraTamanho = 5

            If modelo.ID = 0 Then
                equipamentosModelos.IncluirModelo(modelo)
            Else
                equipamentosModelos.AlterarModelo(modelo.ID, modelo)
            End If

        Catch ex As Exception

            Dim erro = New System.Text.StringBuilder()
            erro.Append("-"c, 30)
            erro.AppendLine()
            erro.AppendLine(Now.ToString())
            erro.AppendLine(ex.Message)

            ' Writing an empty line keeps the same number of lines in each entry when there is no
            ' inner exception.
            If (IsNothing(ex.InnerException)) Then
                erro.AppendLine("")
            Else
                erro.AppendLine(ex.InnerException.ToString())
            End If

            erro.AppendLine(ex.Source)
            erro.AppendLine(ex.StackTrace)

            ' The True argument appends, so earlier entries stay in the log.
            Dim sw = New System.IO.StreamWriter(My.Application.Info.DirectoryPath + "\Log-Erros.txt", True)
            sw.WriteLine(erro)
            sw.Close()
            sw.Dispose()

        End Try

    End Sub
    ''' <summary>
    ''' Clube is checked first, so it wins when both executables are present; Nenhum is returned
    ''' when neither is.
    ''' </summary>
    Private Function VerificarTipoSistema(ByVal caminhoSistema As String) As TiposSistema

        If IO.File.Exists(caminhoSistema + "ClubeNet.exe") Then
            Return TiposSistema.Clube
        End If

        If IO.File.Exists(caminhoSistema + "AcademiaNet.exe") Then
            Return TiposSistema.Academia
        End If

        Return TiposSistema.Nenhum

    End Function

End Module
