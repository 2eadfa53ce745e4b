Imports System.ComponentModel

<System.Runtime.InteropServices.ProgId("CRTPes80.CRTPES")> _
<VBLibrary.VB6Object("CRTPes80.CRTPES")> _
<System.ComponentModel.ToolboxItem(True)> _
Partial Public Class CRTPES

    ''' <summary>
    ''' Set True while CR_Carrega fills the list, so the Click handler returns at once and
    ''' reports no selection for rows that are only being added.
    ''' </summary>
    Private mLoading As Boolean
    ''' <summary>
    ''' -1 means no database class was set. CR_Carrega then stops with error 1020, and Click
    ''' raises 1005 while nothing has been loaded.
    ''' </summary>
    Private mDBClasse As Short = -1

    Dim mCnx As ADODB.Connection
    Dim mTipoDeCarga As crEnumTPESModoCarga
    Dim mIncluiMsgSelecao As Boolean
    Dim mIncluiTodas As Boolean
    Dim mCodTpPessoaDefault As String = ""
    Dim mCodEmpresa As String = ""
    Dim mCodCustomID As String = ""

    'Atributos do Objeto
    Dim mCodTipoPessoa As String = ""
    Dim mDenominacao As String = ""
    Dim mPessoaFisica As Boolean
    Dim mCadastroNormal As Boolean
    Dim mCodAgrupMatr As String = ""
    Dim mCodRetencao As String = ""

#Region "Value parameters"

    ''' <summary>
    ''' Especifica o código da empresa selecionada
    ''' </summary>
    ''' <value>O código da empresa selecionada</value>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public WriteOnly Property CR_CodEmpresa() As String
        Set(ByVal sCodEmpresa As String)
            mCodEmpresa = sCodEmpresa
        End Set
    End Property

    ''' <summary>
    ''' Especifica o código sistema selecionado
    ''' </summary>
    ''' <value>o código do sistema selecionado</value>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public WriteOnly Property CR_CodCustomID() As String
        Set(ByVal sCodCustomID As String)
            mCodCustomID = sCodCustomID
        End Set
    End Property

    ''' <summary>
    ''' Especifica o código do Tipo de Pessoa
    ''' </summary>
    ''' <value>o código do Tipo de Pessoa</value>
    Public Property CR_CodTipoPessoa() As String
        Get
            CR_CodTipoPessoa = mCodTipoPessoa
        End Get
        Set(ByVal sCodTipoPessoa As String)
            mCodTipoPessoa = sCodTipoPessoa
        End Set
    End Property

    ''' <summary>
    ''' Descrição do tipo de pessoa
    ''' </summary>
    ''' <value>Returns a String</value>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property CR_Denominacao() As String
        Get
            CR_Denominacao = mDenominacao
        End Get
    End Property

    ''' <summary>
    ''' Retorna se a pessoa é Física
    ''' </summary>
    ''' <value>Returns a boolean</value>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property CR_PessoaFisica() As Boolean
        Get
            CR_PessoaFisica = mPessoaFisica
        End Get
    End Property

    ''' <summary>
    ''' Retorna se o cadastro é normal
    ''' </summary>
    ''' <value>Returns a boolean</value>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property CR_CadastroNormal() As Boolean
        Get
            CR_CadastroNormal = mCadastroNormal
        End Get
    End Property

    ''' <value>Returns a String</value>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property CR_CodAgrupMatr() As String
        Get
            CR_CodAgrupMatr = mCodAgrupMatr
        End Get
    End Property

    ''' <summary>
    ''' Retorna o código de retenção
    ''' </summary>
    ''' <value>Returns a String</value>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property CR_CodRetencao() As String
        Get
            CR_CodRetencao = mCodRetencao
        End Get
    End Property

#End Region

#Region "Value properties"

    ''' <summary>
    ''' Especifica uma conexão válida com o database (CONEXAO ATIVA) (ADO nativo)
    ''' </summary>
    ''' <value>Uma conexão ativa com a base de dados</value>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property CR_DBConexao() As ADODB.Connection
        Get
            CR_DBConexao = mCnx
        End Get
        Set(ByVal cnx As ADODB.Connection)
            mCnx = cnx
        End Set
    End Property

    ''' <summary>
    ''' Inclui a opção 'TODAS' no grid da combo
    ''' </summary>
    ''' <value>True ou False para incluir/não incluir respectivamente a opção 'TODAS' no grid da combo</value>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public WriteOnly Property CR_IncluiTODAS() As Boolean
        Set(ByVal iTODAS As Boolean)
            mIncluiTodas = iTODAS
        End Set
    End Property

    ''' <summary>
    ''' Inclui a opção '&lt;Selecione um Tipo de Pessoa&gt;' na posição 0 do grid da combo
    ''' </summary>
    ''' <value>True ou False para incluir/não a opção de seleção respectivamente</value>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public WriteOnly Property CR_IncluiMsgSelecao() As Boolean
        Set(ByVal iMsgSelecao As Boolean)
            mIncluiMsgSelecao = iMsgSelecao
        End Set
    End Property

    ''' <summary>
    ''' Informa ao componente qual o tipo de carga para o grid
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public WriteOnly Property CR_ModoDeCarga() As crEnumTPESModoCarga
        Set(ByVal nModo As crEnumTPESModoCarga)
            mTipoDeCarga = nModo
        End Set
    End Property

    ''' <summary>
    ''' Especifica qual Tipo de Pessoa deve aparecer como Default
    ''' </summary>
    ''' <value>Tipo de Pessoa</value>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public WriteOnly Property CR_CodTpPessoaDefault() As String
        Set(ByVal pCodTipoPessoa As String)
            ' Trimmed because CR_Carrega compares it with the trimmed code of each row.
            mCodTpPessoaDefault = Trim(pCodTipoPessoa)
        End Set
    End Property

    ''' <summary>
    ''' Especifica a largura do componente em Twips
    ''' </summary>
    ''' <value>Largura do componente em Twips (1 Pixel= 15 Twips)</value>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public WriteOnly Property CR_Comprimento() As Single
        Set(ByVal sngCompr As Single)
            ' SizeChanged sizes the combo from this width less 45 twips.
            MyBase.WidthTwips = sngCompr
        End Set
    End Property

    ''' <summary>
    ''' Seta a classe do database conectado
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public WriteOnly Property CR_DBClasse() As Short
        Set(ByVal nClasse As Short)
            mDBClasse = nClasse
        End Set
    End Property

    ''' <summary>
    ''' Habilita/desabilita o componente para seleção
    ''' </summary>
    ''' <value>True ou False para Habilitar/Desabilitar respectivamente</value>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public WriteOnly Property CR_Habilita() As Boolean
        Set(ByVal bHabilita As Boolean)
            cbTpPessoa.Enabled = bHabilita
        End Set
    End Property

#End Region

#Region "New methods"

    ''' <summary>
    ''' Objeto retorna erros ocorridos;
    ''' </summary>
    ''' <param name="CodErro">Código do erro ocorrido</param>
    ''' <param name="Descricao">Descrição do erro ocorrido</param>
    ''' <param name="OndeOcorreu">Aonde esta ocorrendo o erro</param>
    ''' <param name="Tipo">Tipo do erro ocorrido</param>
    Public Event Erro(ByVal CodErro As Integer, _
                      ByVal Descricao As String, _
                      ByVal OndeOcorreu As String, _
                      ByVal Tipo As Short)

    ''' <summary>
    ''' Seleção de Tipo de Pessoa
    ''' </summary>
    Public Event Resposta As VBLibrary.Events.VB6BooleanEventHandler

    ''' <summary>
    ''' Reinicializa o componente
    ''' </summary>
    Public Sub CR_ResetTipoPessoa()
        On Error Resume Next
        ' -1 clears the selection. Resume Next keeps an empty list from raising.
        cbTpPessoa.ListIndex = -1
    End Sub

    ''' <summary>
    ''' Seleciona um Tipo de Pessoa
    ''' </summary>
    ''' <param name="pCodTpPes">Tipo de Pessoa</param>
    Public Sub CR_SetTipoPessoa(ByVal pCodTpPes As String)
        On Error Resume Next
        Dim vContador As Short
        ' With an empty list the selection is left alone and Resposta reports False.
        If cbTpPessoa.ListCount = 0 Then
            VBLibrary.Events.VB6BooleanEventDispatcher.Raise(Me, "Resposta", False)
            Exit Sub
        End If
        ' An empty code picks the prompt line at index 0 when one was added, and clears the
        ' selection otherwise.
        If pCodTpPes = "" Then
            If mIncluiMsgSelecao Then
                cbTpPessoa.ListIndex = 0
            Else
                cbTpPessoa.ListIndex = -1
            End If
            Exit Sub
        End If
        Dim iInicio As Short
        ' When TODAS heads the list it is skipped, so its leading "TO" cannot be taken for a
        ' type code.
        If cbTpPessoa.List(0) = "TODAS" Then
            iInicio = 1
        Else
            iInicio = 0
        End If
        ' Rows read "code-name", so the first two characters are the code and the match
        ' ignores case; for example "ab" selects "AB-...". A code longer than two characters
        ' never matches, and with no match the selection stays as it was and no event is
        ' raised.
        For vContador = iInicio To cbTpPessoa.ListCount - 1
            'para encontrar o elemento na combo, devemos procurar
            'apenas nos 2 primeiros caracteres. Caso fosse usado
            'o separador, teriamos que verificar o tamanho da string
            'para prever casos onde existe ainda qualquer caracter
            'além daqueles que representam o CodTipoPessoa
            If Strings.Left(UCase(cbTpPessoa.List(vContador)), 2) = UCase(pCodTpPes) Then
                cbTpPessoa.ListIndex = vContador
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Carrega a combo com as informações dos tipos de pessoa
    ''' </summary>
    Public Sub CR_Carrega()
        ' Order matters. The SQL translator is created before any query, since oTipoPessoa
        ' translates through CREmpLib.oSql. The list is cleared before reading, so a reload
        ' does not duplicate rows, and a failed load leaves it empty.
        On Error GoTo L_Err
        Dim vContador As Short
        Dim vIndiceDefault As Short
        Dim vTppPermitidas As String

        vTppPermitidas = ""

        If (mCnx Is Nothing) Then
            ErroEventDispatcher.Raise(Me, "Erro", 1002, "", "Método Carrega", 1)
            Exit Sub
        End If
        If mDBClasse = -1 Then
            ErroEventDispatcher.Raise(Me, "Erro", 1020, "", "Método Carrega", 1)
            Exit Sub
        End If
        ' MontaSet filters only for modes 0 to 3, so any other mode, including this fallback,
        ' lists every type.
        If mTipoDeCarga < 0 Or _
           mTipoDeCarga > crEnumTPESModoCarga.cr9QualquerTipo Then
            mTipoDeCarga = crEnumTPESModoCarga.cr9QualquerTipo
        End If
        CREmpLib.oSql = New CRSql80.CRSql
        With CREmpLib.oSql
            .CR_DBClasse = mDBClasse
            .CR_DBEsquema = ""
        End With
        cbTpPessoa.Clear()
        'cria o objeto TipoPessoa e inicializa
        CREmpLib.oTpPes = New oTipoPessoa
        With CREmpLib.oTpPes
            'conecta o objeto
            .BDConexao = mCnx
            .BDClasse = mDBClasse

            vTppPermitidas = ""
            ' Only for this customer ID is the company parameter read. A type is kept when its
            ' code appears anywhere in that text (InStr), so an empty or missing parameter
            ' keeps no type at all.
            If Trim(mCodCustomID) = "CST0007" Then
                vTppPermitidas = CREmpLib.oTpPes.GetParamEmpresa(mCodEmpresa)
            End If

            ' BDConexao already sets TotalSet to True. Setting it here keeps the full-list
            ' query even if the order of these lines changes.
            .TotalSet = True
            .MontaSet(CShort(mTipoDeCarga))
            'verifica o retorno do objeto
            If .Retorno = 2 Then
                'erro
                ErroEventDispatcher.Raise(Me, "Erro", .CodErro, .MsgErro, .OndeOcorreu, .TipoErro)
                GoTo L_Exit
            ' Retorno 1 means the query returned no rows. The list stays empty and error 817
            ' is raised.
            ElseIf .Retorno = 1 Then
                ErroEventDispatcher.Raise(Me, "Erro", 817, "", "Método Carrega", 1)
                GoTo L_Exit
            Else
                'retorno TUDO OK
                'Transfere os dados do objeto para o controle
                '
                mLoading = True
                '
                vContador = 0
                ' The prompt must come first so it lands at index 0, where
                ' CR_SetTipoPessoa("") and the "<" test in Click look for it. TODAS follows
                ' it.
                If mIncluiMsgSelecao Then
                    cbTpPessoa.AddItem("<Selecione um Tipo de Pessoa>", -1)
                    vContador = vContador + 1
                End If
                If mIncluiTodas Then
                    cbTpPessoa.AddItem("TODAS", -1)
                    vContador = vContador + 1
                End If
                'carrega a coleção
                vIndiceDefault = 0
                Do While .Retorno = 0
                    ' vContador counts only rows actually added, so vIndiceDefault is the combo
                    ' index even when the filter skips rows.
                    If Trim(mCodCustomID) <> "CST0007" OrElse InStr(vTppPermitidas, .CodTipoPessoa) <> 0 Then
                        If (Trim(.CodTipoPessoa) = mCodTpPessoaDefault) Then
                            vIndiceDefault = vContador
                        End If
                        ' The first two characters are read back as the code by
                        ' CR_SetTipoPessoa and Click.
                        cbTpPessoa.AddItem(.CodTipoPessoa & "-" & .Denominacao, -1)
                        vContador = vContador + 1
                    End If
                    .LeProximo()
                Loop
                ' A row that could not be read fails the load at L_Err.
                If .Retorno = 2 Then Err.Raise(.CodErro, , .MsgErro)

            End If
        End With 'fim do objeto TipoPessoa
        ' Set only after a full load. mLoading is cleared before the default is selected
        ' below, so Click handles that selection instead of ignoring it.
        CREmpLib.gfInicializado = True

        '
        mLoading = False
        '
        If cbTpPessoa.ListCount > 0 Then
            'selecciona a primeira opção de acordo com a setagem do DEFAULT
            cbTpPessoa.ListIndex = vIndiceDefault
        End If
L_Exit:
        Exit Sub
L_Err:
        ' Runtime errors are reported with Tipo 0. The checks above use Tipo 1. The list is
        ' emptied and mLoading cleared, so later Clicks are handled again.
        cbTpPessoa.Clear()
        mLoading = False
        ErroEventDispatcher.Raise(Me, "Erro", Err.Number, Err.Description, "Método Carrega", 0)
    End Sub

    Private Sub cbTpPessoa_Click() Handles cbTpPessoa.Click
        On Error Resume Next
        Dim vCodTpPessoa As String
        vCodTpPessoa = ""
        ' Error 1005 only when nothing was loaded and no database class was set.
        If CREmpLib.gfInicializado = False And mDBClasse = -1 Then
            ErroEventDispatcher.Raise(Me, "Erro", 1005, "", "Seleção", 1)
            Exit Sub
        End If
        If mLoading Then Exit Sub
        If cbTpPessoa.ListCount = 0 Then
            VBLibrary.Events.VB6BooleanEventDispatcher.Raise(Me, "Resposta", False)
            Exit Sub
        End If
        ' Only the prompt line starts with "<".
        If Strings.Left(cbTpPessoa.Text, 1) = "<" Then
            VBLibrary.Events.VB6BooleanEventDispatcher.Raise(Me, "Resposta", False)
            Exit Sub
        End If
        ' For TODAS only the code and name change. The other attributes keep the values of the
        ' previous selection.
        If cbTpPessoa.Text = "TODAS" Then
            mCodTipoPessoa = "TODAS"
            mDenominacao = ""
            VBLibrary.Events.VB6BooleanEventDispatcher.Raise(Me, "Resposta", True)
        Else
            cbTpPessoa.ListIndex = cbTpPessoa.SelectedIndex
            vCodTpPessoa = Strings.Left(cbTpPessoa.Text, 2)

            ' The row is read again so the attributes come from the table, not from the list
            ' text.
            CREmpLib.oTpPes = New oTipoPessoa
            With CREmpLib.oTpPes
                'Inicializa o objeto com as definicoes necessarias
                .BDConexao = mCnx
                .BDClasse = mDBClasse
                'Carrega o objeto
                .CodTipoPessoa = vCodTpPessoa
                ' Must follow BDConexao, whose setter turns TotalSet back on. With TotalSet
                ' off, MontaSet looks up this code and ignores the mode.
                .TotalSet = False
                .MontaSet(4)
                'Verifica o retorno do objeto
                If .Retorno = 2 Then
                    'Erro
                    ErroEventDispatcher.Raise(Me, "Erro", .CodErro, .MsgErro, "Seleção", 0)
                    GoTo L_Exit
                End If
                'Transfere as propriedades do objeto para as
                'propriedades do controle
                mCodTipoPessoa = .CodTipoPessoa
                mDenominacao = .Denominacao
                mPessoaFisica = .PessoaFisica
                mCadastroNormal = .CadastroNormal
                mCodAgrupMatr = .CodAgrupMatr
                mCodRetencao = .CodRetencao
                VBLibrary.Events.VB6BooleanEventDispatcher.Raise(Me, "Resposta", True)
            End With

        End If

L_Exit:
        Exit Sub
    End Sub

    Protected Overrides Sub UserControl_Initialize_VB6()
        VisualBasic6_Support.EnsureVB6LibraryInitialization()
        CREmpLib.gfNoResize = True
        CREmpLib.gfInicializado = False
        mIncluiTodas = False
        mIncluiMsgSelecao = False
        ' 5475 twips at 15 twips per pixel is 365 pixels, the combo width in the designer.
        MyBase.WidthTwips = 5475
    End Sub

    Protected Overrides Sub UserControl_Terminate_VB6()
        On Error Resume Next
        CREmpLib.oTpPes = Nothing
        CREmpLib.oSql = Nothing
    End Sub

    Private Sub ClearDisposableFields()
        UserControl_Terminate_VB6()
    End Sub

    ''' <summary>
    ''' 15 twips per pixel, as in CR_Comprimento. The division applies only in design mode.
    ''' </summary>
    Private Function TwipsToScale(ByVal value As Single) As Single
        If MyBase.DesignMode Then
            TwipsToScale = value / 15
        Else
            TwipsToScale = value
        End If
    End Function

    Private Sub CRTPES_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        On Error Resume Next
        With cbTpPessoa
            .Top = 0
            .Left = 0
            ' In design mode (5475 - 45) / 15 = 362 pixels.
            .Width = TwipsToScale(MyBase.WidthTwips - 45)
        End With
    End Sub

#End Region

#Region "Dispatchers"

    ''' <summary>
    ''' Raises and unpacks the Erro event. The argument order CodErro, Descricao, OndeOcorreu,
    ''' Tipo must be the same in Raise, EventHandler and Dispatch.
    ''' </summary>
    Public Class ErroEventDispatcher
        Inherits VBLibrary.Events.VB6EventDispatcherBase

        Public Sub New()
        End Sub

        Public Overrides Sub Dispatch(ByVal handler_ As System.Delegate, ByVal index_ As Short, ByVal ParamArray args_() As Object)
            Dim CodErro As Integer = CInt(args_(0))
            Dim Descricao As String = CStr(args_(1))
            Dim OndeOcorreu As String = CStr(args_(2))
            Dim Tipo As Short = CShort(args_(3))
            ' A negative index means a single control. Otherwise the handler belongs to a
            ' control array and receives the index.
            If index_ < 0 Then
                DirectCast(handler_, CRTPES.ErroEventHandler).Invoke(CodErro, Descricao, OndeOcorreu, Tipo)
                Exit Sub
            End If
            DirectCast(handler_, ArrayEventHandler).Invoke(index_, CodErro, Descricao, OndeOcorreu, Tipo)
        End Sub

        Public Sub EventHandler(ByVal CodErro As Integer, ByVal Descricao As String, ByVal OndeOcorreu As String, ByVal Tipo As Short)
            Dim args As Object() = New Object() {CodErro, Descricao, OndeOcorreu, Tipo}
            MyBase.Interceptor.DispatchEvent(args)
        End Sub

        Public Shared Sub Raise(ByVal sender As VBLibrary.IVB6Component, ByVal eventName As String, ByVal CodErro As Integer, ByVal Descricao As String, ByVal OndeOcorreu As String, ByVal Tipo As Short)
            Dim args As Object() = New Object() {CodErro, Descricao, OndeOcorreu, Tipo}
            VBLibrary.VB6Utils.DispatchEvent(sender, eventName, args)
        End Sub

        Public Delegate Sub ArrayEventHandler(ByRef index_ As Short, ByVal CodErro As Integer, ByVal Descricao As String, ByVal OndeOcorreu As String, ByVal Tipo As Short)
    End Class

#End Region

End Class
