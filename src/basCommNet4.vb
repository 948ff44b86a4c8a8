Imports System.Net.Mail
Imports System.Security.Cryptography

Module basCommNet4

    Public Function pURLDecode(ByVal strIn As String) As String
        ' Preset so a failed decode returns the input unchanged.
        pURLDecode = strIn

        Try
            pURLDecode = System.Net.WebUtility.UrlDecode(strIn)
        Catch ex As Exception

        End Try
    End Function
End Module
