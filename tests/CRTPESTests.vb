''' <summary>
''' The jobs of CRTPES, through the control as a host uses it, against the PostgreSQL server
''' named by CRTPES80_DB. Each test writes the rows it reads.
''' </summary>
Public Class CRTPESTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a fresh instance, so the constructor resets both tables and builds a
    ''' connected control with CR_DBClasse 0 before the test runs. NovoControle puts a control on
    ''' the shared form and records its events in shared lists: each Resposta as its Boolean, and
    ''' each Erro as "code|description|where|type". Tests drive the control through its CR_ members
    ''' or through the combo that Lista reaches. They then compare Linhas, the combo's lines joined
    ''' by spaces, and the recorded lists. Dispose frees the form and every control on it.
    ''' </summary>
    Private Shared ReadOnly Banco As String = If(Environment.GetEnvironmentVariable("CRTPES80_DB"), "Host=localhost;Port=55432;Username=postgres;Database=crtpes80")
    Private ReadOnly Janela As New Form
    Private ReadOnly Respostas As New List(Of Boolean)
    ''' <summary>
    ''' Holds each Erro as code, description, place and type joined by "|", so one string comparison
    ''' checks all four arguments.
    ''' </summary>
    Private ReadOnly Erros As New List(Of String)
    Private ReadOnly Tipos As CRTPes80.CRTPES

    Public Sub New()
        Executa("DELETE FROM PARAMETRO_EMPRESA")
        Executa("DELETE FROM TIPO_PESSOA")
        ' The columns are code, name, física, cadastro normal, agrupamento and retenção. Rows go
        ' in out of code order so the tests show that the list sorts by code. For example, EF's
        ' NULL agrupamento comes back as "".
        Executa("INSERT INTO TIPO_PESSOA VALUES ('GH', 'Gê', 0, 0, '04', '0473'), ('EF', 'Efe', 1, 0, NULL, '0588'), " &
                "('CD', 'Cê', 0, 1, '02', '1708'), ('AB', 'Alfa', 1, 1, '01', '0561')")
        Tipos = NovoControle(True)
        ' Only the shared control gets a DBClasse; a control from NovoControle without one answers
        ' CR_Carrega with Erro 1020.
        Tipos.CR_DBClasse = 0
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Janela.Dispose()
    End Sub

    Private Function NovoControle(ByVal conectado As Boolean) As CRTPes80.CRTPES
        Dim controle As New CRTPes80.CRTPES
        Janela.Controls.Add(controle)
        AddHandler controle.Resposta, Sub(selecionado) Respostas.Add(selecionado)
        AddHandler controle.Erro, Sub(cod, descricao, onde, tipo) Erros.Add(cod & "|" & descricao & "|" & onde & "|" & tipo)
        If conectado Then
            Dim conexao As New ADODB.Connection
            conexao.Open(Banco)
            controle.CR_DBConexao = conexao
        End If
        NovoControle = controle
    End Function

    Private Shared Sub Executa(ByVal sql As String, ByVal ParamArray valores() As Object)
        Using conexao As New NpgsqlConnection(Banco), comando As New NpgsqlCommand(sql, conexao)
            conexao.Open()
            For i As Integer = 0 To valores.Length - 1
                comando.Parameters.AddWithValue("p" & i, valores(i))
            Next
            comando.ExecuteNonQuery()
        End Using
    End Sub

    Private ReadOnly Property Lista() As ComboBox
        Get
            ' The combo is the control's first child, so this breaks if the designer adds a
            ' control ahead of it.
            Lista = CType(Tipos.Controls(0), ComboBox)
        End Get
    End Property

    Private Function Linhas() As String
        Linhas = String.Join(" ", Lista.Items.Cast(Of String)())
    End Function

    <Fact>
    Public Sub CR_Carrega_ListsPromptTodasAndTheModesRowsInCodeOrder_AndSelectsTheDefault()
        ' IJ has NULL in the last three columns and is still listed. The default "EF " carries a
        ' trailing blank and still selects EF.
        Executa("INSERT INTO TIPO_PESSOA VALUES ('IJ', 'Ij', 1, NULL, NULL, NULL)")
        Tipos.CR_IncluiMsgSelecao = True
        Tipos.CR_IncluiTODAS = True
        Tipos.CR_CodTpPessoaDefault = "EF "
        Tipos.CR_Carrega()
        Assert.Equal("<Selecione um Tipo de Pessoa> TODAS AB-Alfa EF-Efe IJ-Ij", Linhas())
        Assert.Equal("EF-Efe", Lista.Text)
        Assert.Equal({True}, Respostas)
        Assert.Equal("EF", Tipos.CR_CodTipoPessoa)
    End Sub

    <Theory>
    <InlineData(1, "CD-Cê GH-Gê")>
    <InlineData(2, "AB-Alfa CD-Cê")>
    <InlineData(3, "EF-Efe GH-Gê")>
    <InlineData(9, "AB-Alfa CD-Cê EF-Efe GH-Gê")>
    <InlineData(10, "AB-Alfa CD-Cê EF-Efe GH-Gê")>
    Public Sub CR_ModoDeCarga_FiltersTheRows_AndTheFirstLineIsSelected(ByVal modo As Integer, ByVal esperado As String)
        ' Mode 1 keeps rows whose física isn't 1 (CD, GH), mode 2 keeps cadastro normal 1 (AB,
        ' CD), and mode 3 keeps cadastro normal not 1 (EF, GH). Modes 9 and 10 list all four rows.
        Tipos.CR_ModoDeCarga = modo
        Tipos.CR_Carrega()
        Assert.Equal(esperado, Linhas())
        Assert.Equal(0, Lista.SelectedIndex)
        Assert.Equal({True}, Respostas)
    End Sub

    <Fact>
    Public Sub CR_Carrega_ForCST0007_ListsOnlyTheTypesInTheCompanysParameter609()
        ' Only company O'Neil's parameter 609 applies, so 'GH;CD' lists CD and GH in code order.
        ' The quote checks that the company name survives as an SQL literal.
        Executa("INSERT INTO PARAMETRO_EMPRESA VALUES (@p0, 609, 'GH;CD'), (@p0, 608, 'AB'), ('X', 609, 'EF')", "O'Neil")
        Tipos.CR_ModoDeCarga = CRTPes80.crEnumTPESModoCarga.cr9QualquerTipo
        Tipos.CR_CodCustomID = "CST0007"
        Tipos.CR_CodEmpresa = "O'Neil"
        Tipos.CR_Carrega()
        Assert.Equal("CD-Cê GH-Gê", Linhas())
    End Sub

    <Fact>
    Public Sub ChoosingALine_RaisesRespostaWithThatRowsAttributes_TodasAndThePromptTheirOwn()
        Tipos.CR_IncluiMsgSelecao = True
        Tipos.CR_IncluiTODAS = True
        Tipos.CR_Carrega()
        Respostas.Clear()
        Lista.SelectedIndex = 3
        Assert.Equal({"EF", "Efe", "True", "False", "", "0588"},
                     {Tipos.CR_CodTipoPessoa, Tipos.CR_Denominacao, CStr(Tipos.CR_PessoaFisica), CStr(Tipos.CR_CadastroNormal), Tipos.CR_CodAgrupMatr, Tipos.CR_CodRetencao})
        Lista.SelectedIndex = 1
        Assert.Equal({"TODAS", ""}, {Tipos.CR_CodTipoPessoa, Tipos.CR_Denominacao})
        Lista.SelectedIndex = 0
        Assert.Equal({True, True, False}, Respostas)
    End Sub

    <Fact>
    Public Sub CR_SetTipoPessoa_SelectsTheCodeIgnoringCase_AndEmptyPicksThePrompt()
        ' The code O' holds a quote, and it is then looked up as "o'" to show that case is
        ' ignored.
        Executa("INSERT INTO TIPO_PESSOA VALUES ('O''', 'Aspas', 1, 1, NULL, NULL)")
        Tipos.CR_IncluiMsgSelecao = True
        Tipos.CR_Carrega()
        Respostas.Clear()
        Tipos.CR_SetTipoPessoa("o'")
        Assert.Equal("O'-Aspas", Lista.Text)
        Assert.Equal("Aspas", Tipos.CR_Denominacao)
        Tipos.CR_SetTipoPessoa("")
        Assert.Equal(0, Lista.SelectedIndex)
        Assert.Equal({True, False}, Respostas)
    End Sub

    <Fact>
    Public Sub CR_SetTipoPessoa_AnswersFalseOnAnEmptyList_AndEmptyClearsWithoutPrompt()
        ' Nothing is loaded yet, so the lookup fails and answers False.
        Tipos.CR_SetTipoPessoa("AB")
        Assert.Equal({False}, Respostas)
        Tipos.CR_Carrega()
        Tipos.CR_SetTipoPessoa("")
        Assert.Equal(-1, Lista.SelectedIndex)
        Assert.Equal({False, True}, Respostas)
    End Sub

    <Fact>
    Public Sub CR_ResetTipoPessoa_ClearsTheSelectionWithoutResposta()
        Tipos.CR_Carrega()
        Tipos.CR_ResetTipoPessoa()
        Assert.Equal(-1, Lista.SelectedIndex)
        Assert.Equal({True}, Respostas)
    End Sub

    <Fact>
    Public Sub CR_Habilita_DisablesAndEnablesTheList()
        Tipos.CR_Habilita = False
        Assert.False(Lista.Enabled)
        Tipos.CR_Habilita = True
        Assert.True(Lista.Enabled)
    End Sub

    <Fact>
    Public Sub CR_Comprimento_SetsTheWidthInTwips_AndTheListEnds45TwipsShort()
        ' 3000 twips at 15 per pixel make 200 pixels; the list gets (3000 - 45) / 15 = 197.
        Tipos.CR_Comprimento = 3000
        Assert.Equal(200, Tipos.Width)
        Assert.Equal(197, Lista.Width)
    End Sub

    <Fact>
    Public Sub CR_Carrega_WithoutDBClasse_RaisesErro1020AndListsNothing()
        Dim semClasse As CRTPes80.CRTPES = NovoControle(True)
        semClasse.CR_Carrega()
        Assert.Equal({"1020||Método Carrega|1"}, Erros)
        Assert.Equal(0, CType(semClasse.Controls(0), ComboBox).Items.Count)
    End Sub

    <Fact>
    Public Sub CR_Carrega_RaisesErro1002WithoutConnection_And817WithoutRows()
        ' The unconnected control's 1002 comes first, then the emptied table gives 817.
        NovoControle(False).CR_Carrega()
        Executa("DELETE FROM TIPO_PESSOA")
        Tipos.CR_Carrega()
        Assert.Equal({"1002||Método Carrega|1", "817||Método Carrega|1"}, Erros)
    End Sub

    <Fact>
    Public Sub AFailingQuery_RaisesErroWithTheDatabasesMessage_OnLoadAndOnSelection()
        Tipos.CR_Carrega()
        ' Renaming makes every TIPO_PESSOA query fail. The Finally restores the table even if a
        ' step throws.
        Executa("ALTER TABLE TIPO_PESSOA RENAME TO TIPO_PESSOA_FORA")
        Try
            Lista.SelectedIndex = 1
            Tipos.CR_Carrega()
        Finally
            Executa("ALTER TABLE TIPO_PESSOA_FORA RENAME TO TIPO_PESSOA")
        End Try
        Assert.Equal(2, Erros.Count)
        ' A failing selection reports "Seleção", and a failing load reports "Método MontaSet" and
        ' leaves the list empty; both carry type 0.
        Assert.Matches("^-?\d+\|.*tipo_pessoa.*does not exist\|Seleção\|0$", Erros(0))
        Assert.Matches("^-?\d+\|.*tipo_pessoa.*does not exist\|Método MontaSet\|0$", Erros(1))
        Assert.Equal(0, Lista.Items.Count)
    End Sub
End Class
