''' <summary>
''' Load mode for CR_ModoDeCarga. oTipoPessoa.MontaSet filters for 0 to 3 (0: tppTipoFisJur = 1;
''' 1: tppTipoFisJur &lt;&gt; 1; 2: tppPesFisCadastro = 1; 3: tppPesFisCadastro &lt;&gt; 1); any
''' other mode lists every type.
''' </summary>
Public Enum crEnumTPESModoCarga
    cr9QualquerTipo = 9
End Enum
