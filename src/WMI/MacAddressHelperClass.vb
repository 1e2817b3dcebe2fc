Namespace WMI
    Public Class MacAddressHelperClass

        ''' <summary>
        ''' Rewrites a MAC address given with any separator, or none, as pairs of hex digits
        ''' joined by Separator: "00:1A:2B:3C:4D:5E" with "-"c gives "00-1A-2B-3C-4D-5E".
        ''' </summary>
        Public Shared Function toMACaddress(ByVal MAC As String, ByVal Separator As Char) As String
            Dim Digits As String = System.Text.RegularExpressions.Regex.Replace(MAC, "[^0-9A-Fa-f]", "")
            Dim Pairs As New List(Of String)
            For i As Integer = 0 To Digits.Length - 2 Step 2
                Pairs.Add(Digits.Substring(i, 2))
            Next
            Return String.Join(Separator.ToString(), Pairs)
        End Function

    End Class
End Namespace
