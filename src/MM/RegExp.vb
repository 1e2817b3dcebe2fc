Namespace MM
    Public Class RegExp

        Public Shared Function ReplaceMultipleSpaceWithSingleSpace(ByVal Input As String) As String
            ' Only runs of two or more plain spaces collapse, and tabs stay as they are: "a   b"
            ' gives "a b".
            Return System.Text.RegularExpressions.Regex.Replace(Input, " {2,}", " ")
        End Function

    End Class
End Namespace
