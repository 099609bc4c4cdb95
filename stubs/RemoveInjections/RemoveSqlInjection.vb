' Stands in for the RemoveInjections library (RemoveInjections.RemoveSqlInjection): strips from a text
' what would break out of a SQL string literal (quotes, comment marks, statement separators).
Namespace RemoveInjections
    Public Class RemoveSqlInjection
        Private Shared ReadOnly Perigosos As String() = {"'", """", "--", "/*", "*/", ";"}

        Public Function RetiraSQLInjection(ByVal text As String) As String
            If text Is Nothing Then Return Nothing
            For Each p As String In Perigosos
                text = text.Replace(p, "")
            Next
            Return text
        End Function
    End Class
End Namespace
