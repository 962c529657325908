Imports System.Text.RegularExpressions
Imports Sy.Text
Public Class CommonReg
    ''' <summary>
    ''' Covers only the CJK Unified Ideographs range U+4E00 to U+9FA5, so Chinese punctuation such
    ''' as full-width commas counts as non-Chinese in both patterns below.
    ''' </summary>
    Private Shared ReadOnly Chinese As String = "[\u4e00-\u9fa5]"

#Region "中文"
    Private Shared ReadOnly Property ContainChinese_ As New LazyRegex(Chinese)
    Public Shared ReadOnly Property [ContainChinese] As Regex
        Get
            Return ContainChinese_.Value
        End Get
    End Property

    ''' <summary>
    ''' Anchored and using +, so the whole input must be Chinese: "中文" matches, while "中a" and an
    ''' empty string do not.
    ''' </summary>
    Private Shared ReadOnly Property AllChinese_ As New LazyRegex("^" & Chinese & "+$")
    Public Shared ReadOnly Property [AllChinese] As Regex
        Get
            Return AllChinese_.Value
        End Get
    End Property
#End Region

#Region "数字"
    Private Shared ReadOnly Property ContainNumber_ As New LazyRegex("\d")
    Public Shared ReadOnly Property [ContainNumber] As Regex
        Get
            Return ContainNumber_.Value
        End Get
    End Property

    Private Shared ReadOnly Property AllNumber_ As New LazyRegex("^\d+$")
    Public Shared ReadOnly Property [AllNumber] As Regex
        Get
            Return AllNumber_.Value
        End Get
    End Property

    ''' <summary>
    ''' Matches each run of non-digits, so replacing matches with an empty string keeps only the
    ''' digits: "a1-b22" becomes "122".
    ''' </summary>
    Private Shared ReadOnly Property NotNumber_ As New LazyRegex("[^\d]+")
    Public Shared ReadOnly Property [NotNumber] As Regex
        Get
            Return NotNumber_.Value
        End Get
    End Property
#End Region


#Region "Ip"
    Private Shared ReadOnly Property IPNumber_ As New LazyRegex("^((2[0-4]\d|25[0-5]|[01]?\d\d?)\.){3}(2[0-4]\d|25[0-5]|[01]?\d\d?)$")
    Public Shared ReadOnly Property [IPNumber] As Regex
        Get
            Return IPNumber_.Value
        End Get
    End Property
#End Region

End Class
