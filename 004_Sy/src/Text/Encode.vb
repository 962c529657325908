Namespace Text
    ''' <summary>
    ''' 编码
    ''' </summary>
    Public NotInheritable Class Encode
        ''' <summary>
        ''' Url编码,Encoding为Nothing时使用UTF-8
        ''' </summary>
        Public Shared Function Url_Encode(Text As String, Encoding As System.Text.Encoding) As String
            ' HttpUtility.UrlEncode turns spaces into "+" rather than "%20"; Nothing for Encoding
            ' means UTF-8.
            Return System.Web.HttpUtility.UrlEncode(Text, If(Encoding, System.Text.Encoding.UTF8))
        End Function

        Public Shared Function Base64_Encode(Bytes As Byte()) As String
            ' Throws ArgumentNullException when Bytes is Nothing.
            Return Convert.ToBase64String(Bytes)
        End Function
    End Class
End Namespace
