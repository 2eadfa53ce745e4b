''' <summary>
''' Reads rows of the TIPO_PESSOA table through a caller-supplied ADO connection and exposes the
''' current row as properties. MontaSet builds a SQL template, has CREmpLib.oSql translate it with
''' CR_Traduz, runs it, and loads the first row. LeProximo then walks the cursor, one row per call.
''' Retorno carries the outcome: 0 means a row is loaded, 1 means there are no more rows, and 2
''' means an error, described by CodErro, MsgErro, OndeOcorreu and TipoErro. Callers set BDConexao,
''' BDClasse, then TotalSet (and CodTipoPessoa for a single lookup) before MontaSet, and
''' CREmpLib.oSql must already exist.
''' </summary>
Friend Class oTipoPessoa
    Implements System.IDisposable

    ''' <summary>
    ''' The connection is shared by MontaSet and GetParamEmpresa; nothing in this class opens or
    ''' closes it.
    ''' </summary>
    Private mvarCn As ADODB.Connection
    ''' <summary>
    ''' The open cursor. sMoveDados copies its current row into the mtpp fields, and LeProximo
    ''' advances it.
    ''' </summary>
    Private mvarDset As ADODB.Recordset

    Private mvarRetorno As Short
    Private mvarTipoBanco As Short
    ''' <summary>
    ''' True lists rows filtered by the pModo argument and ordered by code; False fetches the single
    ''' row whose code is in mtppCodTipoPessoa.
    ''' </summary>
    Private mvarTotalSet As Boolean
    Private mvarCodErro As Integer
    Private mvarMsgErro As String = ""
    Private mvarOndeOcorreu As String = ""
    Private mvarTipoErro As Short

    Private mtppCodTipoPessoa As String = ""
    Private mtppDenominacao As String = ""
    Private mtppPessoaFisica As Boolean
    Private mtppCadastroNormal As Boolean
    Private mtppCodAgrupMatr As String = ""
    Private mtppCodRetencao As String = ""

    Public Property CodTipoPessoa() As String
        Get
            CodTipoPessoa = mtppCodTipoPessoa
        End Get
        Set(ByVal pValue As String)
            mtppCodTipoPessoa = pValue
        End Set
    End Property

    Public Property Denominacao() As String
        Get
            Denominacao = mtppDenominacao
        End Get
        Set(ByVal pValue As String)
            mtppDenominacao = pValue
        End Set
    End Property

    Public Property PessoaFisica() As Boolean
        Get
            PessoaFisica = mtppPessoaFisica
        End Get
        Set(ByVal pValue As Boolean)
            mtppPessoaFisica = pValue
        End Set
    End Property

    Public Property CadastroNormal() As Boolean
        Get
            CadastroNormal = mtppCadastroNormal
        End Get
        Set(ByVal pValue As Boolean)
            mtppCadastroNormal = pValue
        End Set
    End Property

    Public Property CodAgrupMatr() As String
        Get
            CodAgrupMatr = mtppCodAgrupMatr
        End Get
        Set(ByVal pValue As String)
            mtppCodAgrupMatr = pValue
        End Set
    End Property

    Public Property CodRetencao() As String
        Get
            CodRetencao = mtppCodRetencao
        End Get
        Set(ByVal pValue As String)
            mtppCodRetencao = pValue
        End Set
    End Property

    'Propriedades Expostas por Default
    '
    Public Property BDConexao() As ADODB.Connection
        Get
            BDConexao = mvarCn
        End Get
        Set(ByVal pValue As ADODB.Connection)
            mvarCn = pValue
            ' Setting the connection forces list mode, so TotalSet = False only works when it is
            ' set after BDConexao, as both callers in CRTPES do.
            mvarTotalSet = True
        End Set
    End Property
    '
    Public ReadOnly Property Retorno() As Short
        Get
            Retorno = mvarRetorno
        End Get
    End Property

    Public WriteOnly Property TotalSet() As Boolean
        Set(ByVal pValue As Boolean)
            mvarTotalSet = pValue
        End Set
    End Property

    Public WriteOnly Property BDClasse() As Short
        Set(ByVal pValue As Short)
            mvarTipoBanco = pValue
        End Set
    End Property

    Public ReadOnly Property CodErro() As Integer
        Get
            CodErro = mvarCodErro
        End Get
    End Property

    Public ReadOnly Property MsgErro() As String
        Get
            MsgErro = mvarMsgErro
        End Get
    End Property

    Public ReadOnly Property OndeOcorreu() As String
        Get
            OndeOcorreu = mvarOndeOcorreu
        End Get
    End Property

    Public ReadOnly Property TipoErro() As Short
        Get
            TipoErro = mvarTipoErro
        End Get
    End Property
    '
    'Funções Expostas por Default
    '
    Public Sub MontaSet(ByVal pModo As Short)
        On Error GoTo L_Err

        Dim vSQL As String
        vSQL = ""
        ' The location is set first so that any later error, including one caught at L_Err,
        ' reports this method.
        mvarOndeOcorreu = "Método MontaSet"
        'trava conexao
        If (mvarCn Is Nothing) Then
            ' MsgErro is left unchanged here. The error fields are never cleared on success, so
            ' they are meaningful only when Retorno is 2.
            mvarCodErro = 1001
            mvarTipoErro = 1
            mvarRetorno = 2
            Exit Sub
        End If
        ' The old cursor is dropped so that a failure below cannot leave LeProximo reading rows
        ' from a previous query.
        mvarDset = Nothing
        vSQL = "SELECT * " & _
               "FROM TIPO_PESSOA"
        If Not (mvarTotalSet) Then
            ' The code is placed inside a $[ ] marker, and the %1 markers below are likewise left
            ' for CR_Traduz to resolve.
            vSQL = vSQL & _
                   " WHERE tppCodTipoPessoa = $[" & mtppCodTipoPessoa & "]"
        Else
            ' Only pModo 0 to 3 add a filter. Any other value, such as the 4 sent by
            ' cbTpPessoa_Click, adds no WHERE clause and lists every row.
            Select Case pModo
                Case 0
                    vSQL = vSQL & _
                           " WHERE tppTipoFisJur = %1"
                Case 1
                    vSQL = vSQL & _
                           " WHERE tppTipoFisJur <> %1"
                Case 2
                    vSQL = vSQL & _
                           " WHERE tppPesFisCadastro = %1"
                Case 3
                    vSQL = vSQL & _
                           " WHERE tppPesFisCadastro <> %1"
            End Select
            vSQL = vSQL & _
                   " ORDER BY tppCodTipoPessoa"
        End If
        '
        'traduz para o database corrente
        With CREmpLib.oSql
            ' When translation fails, CodErro becomes 1019 and MsgErro holds the translator
            ' message followed by the generated SQL.
            If .CR_Traduz(vSQL, False) Then
                mvarDset = mvarCn.Execute(.CR_SQLGerado, , 0)
            Else
                SetSQLErro(.CR_MsgErro & vbCrLf & _
                           .CR_SQLGerado)
                mvarRetorno = 2
                Exit Sub
            End If
        End With
        ' With an empty result, Retorno is 1 and no row is copied; CR_Carrega reports that case as
        ' error 817.
        If mvarDset.EOF Then
            mvarRetorno = 1
            Exit Sub
        End If
        ' On success sMoveDados sets Retorno to 0; if a field cannot be read it sets Retorno to 2.
        sMoveDados()
        Exit Sub
L_Err:
        mvarMsgErro = Err.Description
        mvarCodErro = Err.Number
        mvarTipoErro = 0
        mvarRetorno = 2

    End Sub

    ''' <summary>
    ''' Copies the current row into the properties. Joining "" to each Value turns a Null text
    ''' column into "". A missing column jumps to L_Err and reports "Método MoveDados".
    ''' </summary>
    Private Sub sMoveDados()
        On Error GoTo L_Err
        'move os dados para o objeto
        'se DSet vazio
        If (mvarDset Is Nothing) Then
            mvarRetorno = 1
            Exit Sub
        ElseIf mvarDset.EOF Then
            mvarRetorno = 1
            Exit Sub
        End If
        mtppCodTipoPessoa = "" & mvarDset.Fields("tppCodTipoPessoa").Value
        mtppDenominacao = "" & mvarDset.Fields("tppDenominacao").Value
        ' Any value other than 1, Null included, counts as False.
        If Val("" & mvarDset.Fields("tppTipoFisJur").Value) = 1 Then
            mtppPessoaFisica = True
        Else
            mtppPessoaFisica = False
        End If
        If Val("" & mvarDset.Fields("tppPesFisCadastro").Value) = 1 Then
            mtppCadastroNormal = True
        Else
            mtppCadastroNormal = False
        End If
        mtppCodAgrupMatr = "" & mvarDset.Fields("tppCodAgrupMatr").Value
        mtppCodRetencao = "" & mvarDset.Fields("tppCodRetencao").Value
        mvarRetorno = 0
        Exit Sub
L_Err:
        mvarMsgErro = Err.Description
        mvarCodErro = Err.Number
        mvarOndeOcorreu = "Método MoveDados"
        mvarTipoErro = 0
        mvarRetorno = 2
    End Sub

    ''' <summary>
    ''' Returns parEmpConteudoParam of parameter 609 for the given company, or "" when no row
    ''' exists, the value is Null, translation fails or an error occurs. Failures only set CodErro
    ''' and MsgErro, never Retorno. CR_Carrega then tests each code against the result with InStr.
    ''' </summary>
    Public Function GetParamEmpresa(ByVal pCodEmpresa As String) As String
        On Error GoTo L_ERR

        Dim vRS As ADODB.Recordset
        Dim vSQL As String
        vSQL = "SELECT * " & _
               "FROM PARAMETRO_EMPRESA"
        '
        GetParamEmpresa = ""
        vSQL = vSQL & " WHERE parEmpCodEmpresa = $[" & pCodEmpresa & "]" & _
                " AND parEmpNroSequencial= %609"
        '
        With CREmpLib.oSql
            If .CR_Traduz(vSQL, False) Then
                vRS = mvarCn.Execute(.CR_SQLGerado, , 0)
            Else
                mvarCodErro = 1019
                mvarMsgErro = .CR_MsgErro
                GoTo L_EXIT
            End If
        End With
        ' No row means the function keeps returning "".
        If vRS.EOF Then
            ' Do Nothing
        Else
            If Not VBLibrary.VB6VariantMethods.IsNull6(vRS.Fields("parEmpConteudoParam").Value) Then
                GetParamEmpresa = vRS.Fields("parEmpConteudoParam").Value
            End If
        End If
L_EXIT:
        ' Reached on every path, including translation failure, where vRS was never assigned.
        vRS = Nothing
        Exit Function
L_ERR:
        mvarCodErro = Err.Number
        mvarMsgErro = Err.Description
        GetParamEmpresa = ""
        ' Resume clears the error state before the function leaves through L_EXIT.
        Resume L_EXIT
    End Function

    ''' <summary>
    ''' Moves to the next row. At the end Retorno becomes 1. An error in moving, or a field
    ''' error in sMoveDados, sets 2 with CodErro and MsgErro; CR_Carrega then fails the load.
    ''' </summary>
    Public Sub LeProximo()
        On Error GoTo L_Err
        ' The cursor is Nothing when MontaSet failed before executing, so reading further just
        ' reports the end of the rows.
        If mvarDset Is Nothing Then
            mvarRetorno = 1
        Else
            mvarDset.MoveNext()
            If mvarDset.EOF Then
                mvarRetorno = 1
            Else
                sMoveDados()
            End If
        End If
        Exit Sub
L_Err:
        mvarMsgErro = Err.Description
        mvarCodErro = Err.Number
        mvarOndeOcorreu = "Método LeProximo"
        mvarTipoErro = 0
        mvarRetorno = 2
    End Sub

    ''' <summary>
    ''' Sets only the error details; the caller must still set Retorno to 2.
    ''' </summary>
    Private Sub SetSQLErro(ByVal pMsg As String)
        mvarCodErro = 1019
        mvarMsgErro = pMsg
        mvarTipoErro = 0
    End Sub

    Private Sub Class_Initialize_VB6()
        On Error Resume Next
        'inicializa
        mvarDset = Nothing
    End Sub

    Private Sub Class_Terminate_VB6()
        On Error Resume Next
        mvarDset = Nothing
    End Sub

    Public Sub New()
        Class_Initialize_VB6()
    End Sub

    ''' <summary>
    ''' Releases only the recordset reference. The connection belongs to the caller and is not
    ''' closed here.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        Class_Terminate_VB6()
    End Sub

End Class
