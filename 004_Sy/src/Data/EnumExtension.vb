Imports System.Globalization
Imports System.Runtime.CompilerServices

Namespace Data
    ''' <summary>
    ''' 枚举描述
    ''' </summary>
    Public Module EnumExtension
        ''' <summary>
        ''' 一个参数为缺省描述,两个参数为区域名称和该区域的描述
        ''' </summary>
        <AttributeUsage(AttributeTargets.Field, AllowMultiple:=True)>
        Public Class DescriptionAttribute
            Inherits Attribute
            ''' <summary>
            ''' Nothing marks the default description, which GetDescription uses as the fallback.
            ''' </summary>
            Public ReadOnly Property Culture As String
            Public ReadOnly Property Text As String

            Public Sub New(Text As String)
                Me.Text = Text
            End Sub

            Public Sub New(Culture As String, Text As String)
                Me.Culture = Culture
                Me.Text = Text
            End Sub
        End Class

        ''' <summary>
        ''' 当前界面区域的描述,否则缺省描述
        ''' </summary>
        <Extension>
        Public Function GetDescription(Value As [Enum]) As String
            ' GetField returns Nothing for values that are not a single named member, such as
            ' combined flags ("A, B") or an undefined number. Those fall through to ToString.
            Dim Field = Value.GetType().GetField(Value.ToString())
            Dim All = If(Field?.GetCustomAttributes(GetType(DescriptionAttribute), False), {}).Cast(Of DescriptionAttribute)()
            ' The culture name must match exactly: a UI culture of "zh-CN" does not match an
            ' attribute marked "zh", and parent cultures are not tried.
            Dim Found = If(All.FirstOrDefault(Function(d) d.Culture = CultureInfo.CurrentUICulture.Name),
                           All.FirstOrDefault(Function(d) d.Culture Is Nothing))
            ' With no matching attribute, the result is the enum member's own name.
            Return If(Found?.Text, Value.ToString())
        End Function
    End Module
End Namespace
