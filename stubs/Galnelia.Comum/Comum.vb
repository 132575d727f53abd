' Stand-in for the shared library Galnelia.Comum, which can't be had: only the members that
' AtualizaCometNet calls, working on MariaDB through MySqlConnector.

Public Enum TiposSistema
    Nenhum
    Academia
    Clube
End Enum

Public Enum TiposBancoDeDados
    MySQL
End Enum

Public Class Sessao
    Public Property CaminhoApp As String
    Public Property TipoBancoDeDados As TiposBancoDeDados
    Public Property ConexaoBancoDeDados As String
    Public Property TipoSistema As TiposSistema
    Public Property DadosUsuario As Usuarios.stuUSUARIO
End Class

Public Class ConfiguracaoBancoDeDados
    Public TipoBancoDados As TiposBancoDeDados
    Public Servidor, Banco, Usuario, Senha As String
    Public Porta As UInteger
End Class

Public Class ConexaoBancoDeDados

    Public Sub New(ByVal sessao As Sessao)
    End Sub

    ' Reads the "Chave=Valor" lines of the settings file; sections are ignored.
    Public Function CarregaArquivo(ByVal arquivo As String) As ConfiguracaoBancoDeDados
        Dim valores = IO.File.ReadAllLines(arquivo).Where(Function(l) l.Contains("=")).ToDictionary(Function(l) l.Split("="c)(0).Trim(), Function(l) l.Substring(l.IndexOf("="c) + 1).Trim())
        Return New ConfiguracaoBancoDeDados With {.TipoBancoDados = [Enum].Parse(GetType(TiposBancoDeDados), valores("Tipo")), .Servidor = valores("Servidor"),
            .Porta = valores("Porta"), .Banco = valores("Banco"), .Usuario = valores("Usuario"), .Senha = valores("Senha")}
    End Function

    Public Function RetornaStringConexao(ByVal configuracao As ConfiguracaoBancoDeDados, ByVal pooling As Boolean) As String
        Return New MySqlConnectionStringBuilder With {.Server = configuracao.Servidor, .Port = configuracao.Porta, .Database = configuracao.Banco,
            .UserID = configuracao.Usuario, .Password = configuracao.Senha, .Pooling = pooling}.ConnectionString
    End Function

End Class

Public Class Consultas

    Private ReadOnly _sessao As Sessao

    Public Sub New(ByVal sessao As Sessao)
        _sessao = sessao
    End Sub

    ' Runs sql on the session's connection, with the values for its "?" placeholders in order;
    ' maximoRegistros 0 returns every row.
    Public Function RetornaTabela(ByVal sql As String, ByVal maximoRegistros As Integer, ByVal somenteEstrutura As Boolean, ByVal ParamArray valores() As Object) As DataTable
        Dim tabela = New DataTable()
        Using conexao = New MySqlConnection(_sessao.ConexaoBancoDeDados), adaptador = New MySqlDataAdapter(sql, conexao)
            For Each valor In valores
                adaptador.SelectCommand.Parameters.Add(New MySqlParameter With {.Value = valor})
            Next
            If somenteEstrutura Then
                adaptador.FillSchema(tabela, SchemaType.Source)
            Else
                adaptador.Fill(0, maximoRegistros, tabela)
            End If
        End Using
        Return tabela
    End Function

End Class

Public Class Usuarios

    Public Structure stuUSUARIO
        Public ID As Integer
        Public Nome As String
    End Structure

    Private ReadOnly _consultas As Consultas

    Public Sub New(ByVal sessao As Sessao)
        _consultas = New Consultas(sessao)
    End Sub

    Public Sub LocalizarUsuario(ByVal id As Integer, ByRef usuario As stuUSUARIO)
        Dim linha = _consultas.RetornaTabela("SELECT ID, Nome FROM usuarios WHERE ID = ?", 0, False, id).Rows(0)
        usuario.ID = linha("ID")
        usuario.Nome = linha("Nome")
    End Sub

End Class

' The columns of equipamentos_modelos are named as the fields of stuMODELO.
Public Class EquipamentosModelos

    Public Structure stuMODELO
        Public ID As Integer
        Public Marca, Modelo, ProgramaConfiguracao, ProgramaDigitais, ProgramaEnvio, ProgramaColeta, NomeJanelaColeta As String
        Public BuscaDiretorio As Boolean
        Public NomeArquivoColeta As String
        Public MatriculaInicio, MatricualTamanho, DataInicio, DataTamanho, HoraInicio, HoraTamanho As Integer
    End Structure

    Private ReadOnly _consultas As Consultas
    Private ReadOnly _campos As Reflection.FieldInfo() = GetType(stuMODELO).GetFields().Where(Function(c) c.Name <> "ID").ToArray()

    Public Sub New(ByVal sessao As Sessao)
        _consultas = New Consultas(sessao)
    End Sub

    Public Sub LocalizarModelo(ByVal id As Integer, ByRef modelo As stuMODELO)
        Dim linha = _consultas.RetornaTabela("SELECT * FROM equipamentos_modelos WHERE ID = ?", 0, False, id).Rows(0)
        ' SetValue changes the one box that a ValueType variable holds.
        Dim caixa As ValueType = modelo
        For Each campo In GetType(stuMODELO).GetFields()
            campo.SetValue(caixa, linha(campo.Name))
        Next
        modelo = caixa
    End Sub

    Public Sub IncluirModelo(ByVal modelo As stuMODELO)
        _consultas.RetornaTabela("INSERT INTO equipamentos_modelos (" + String.Join(", ", _campos.Select(Function(c) c.Name)) + ") VALUES (" +
            String.Join(", ", _campos.Select(Function(c) "?")) + ")", 0, False, Valores(modelo))
    End Sub

    Public Sub AlterarModelo(ByVal id As Integer, ByVal modelo As stuMODELO)
        _consultas.RetornaTabela("UPDATE equipamentos_modelos SET " + String.Join(", ", _campos.Select(Function(c) c.Name + " = ?")) + " WHERE ID = ?", 0, False, Valores(modelo, id))
    End Sub

    Private Function Valores(ByVal modelo As stuMODELO, ByVal ParamArray outros() As Object) As Object()
        Return _campos.Select(Function(c) c.GetValue(modelo)).Concat(outros).ToArray()
    End Function

End Class
