' Replacement for CRSql80, the SQL translator, which can't be had here. It reads the notation
' that the control writes its SQL in: $[text] is a string literal and %n is the number n.

Namespace CRSql80

    Public Class CRSql
        Public CR_DBClasse As Short
        Public CR_DBEsquema As String = ""
        Public CR_SQLGerado As String = ""
        Public CR_MsgErro As String = ""

        ''' <summary>
        ''' Puts the SQL for pSQL in CR_SQLGerado and returns True, or returns False with
        ''' CR_MsgErro, and pSQL in CR_SQLGerado, where the text can't be translated.
        ''' </summary>
        Public Function CR_Traduz(ByVal pSQL As String, ByVal pFlag As Boolean) As Boolean
            Dim vSQL As New System.Text.StringBuilder
            Dim i As Integer = 0
            CR_MsgErro = ""
            Do While i < pSQL.Length
                If String.CompareOrdinal(pSQL, i, "$[", 0, 2) = 0 Then
                    Dim vFim As Integer = pSQL.IndexOf("]"c, i + 2)
                    If vFim < 0 Then
                        CR_MsgErro = "Literal $[ sem ] na posição " & (i + 1)
                        CR_SQLGerado = pSQL
                        Return False
                    End If
                    vSQL.Append("'").Append(pSQL.Substring(i + 2, vFim - i - 2).Replace("'", "''")).Append("'")
                    i = vFim + 1
                ElseIf pSQL(i) = "%"c AndAlso i + 1 < pSQL.Length AndAlso Char.IsDigit(pSQL(i + 1)) Then
                    i = i + 1
                    Do While i < pSQL.Length AndAlso Char.IsDigit(pSQL(i))
                        vSQL.Append(pSQL(i))
                        i = i + 1
                    Loop
                Else
                    vSQL.Append(pSQL(i))
                    i = i + 1
                End If
            Loop
            CR_SQLGerado = vSQL.ToString()
            Return True
        End Function
    End Class

End Namespace
