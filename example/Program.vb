' The host's part and no more: opens the database named by CRTPES80_DB, puts a CRTPES on a form
' with a label, loads it, and shows each Resposta and Erro in the label and on standard output.
Module Program
    Private WithEvents Tipos As CRTPes80.CRTPES
    Private Resultado As Label

    <STAThread>
    Sub Main()
        Dim conexao As New ADODB.Connection
        conexao.Open(If(Environment.GetEnvironmentVariable("CRTPES80_DB"), "Host=localhost;Port=55432;Username=postgres;Database=crtpes80"))
        Dim janela As New Form With {.Text = "CRTPES", .Width = 640, .Height = 120}
        Tipos = New CRTPes80.CRTPES With {.Location = New Point(10, 10)}
        Resultado = New Label With {.Location = New Point(10, 45), .AutoSize = True}
        janela.Controls.Add(Tipos)
        janela.Controls.Add(Resultado)
        Tipos.CR_DBConexao = conexao
        Tipos.CR_DBClasse = 0
        Tipos.CR_IncluiMsgSelecao = True
        Tipos.CR_IncluiTODAS = True
        Tipos.CR_Carrega()
        Application.Run(janela)
    End Sub

    Private Sub Mostra(ByVal texto As String)
        Resultado.Text = texto
        Console.WriteLine(texto)
    End Sub

    Private Sub Tipos_Resposta(ByVal selecionado As Boolean) Handles Tipos.Resposta
        Mostra("Resposta " & selecionado & ": " & Tipos.CR_CodTipoPessoa & " " & Tipos.CR_Denominacao &
               ", física " & Tipos.CR_PessoaFisica & ", cadastro normal " & Tipos.CR_CadastroNormal &
               ", agrupamento " & Tipos.CR_CodAgrupMatr & ", retenção " & Tipos.CR_CodRetencao)
    End Sub

    Private Sub Tipos_Erro(ByVal CodErro As Integer, ByVal Descricao As String, ByVal OndeOcorreu As String, ByVal Tipo As Short) Handles Tipos.Erro
        Mostra("Erro " & CodErro & ": " & Descricao & " (" & OndeOcorreu & ", tipo " & Tipo & ")")
    End Sub
End Module
