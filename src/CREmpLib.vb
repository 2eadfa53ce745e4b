''' <summary>
''' State that CRTPES and oTipoPessoa share: the SQL translator, the current TipoPessoa reader
''' and the flags set as the control starts and loads.
''' </summary>
Friend Module CREmpLib
    Friend oSql As CRSql80.CRSql
    Friend oTpPes As oTipoPessoa
    Friend gfInicializado As Boolean
    Friend gfNoResize As Boolean
End Module
