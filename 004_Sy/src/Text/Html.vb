Namespace Text
''' <summary>
''' Html常用的处理
''' </summary>
Public Class Html


#Region "公用方法"

    ''' <summary>
    ''' 移除Html标签
    ''' </summary>
    ''' <param name="html">html文本</param>
    Public Shared Function [RemoveTag](html As String) As String
        ' Defaults to dropping script and style elements together with their content.
        Return RemoveTag(html, RemoveType.Script_Style)
    End Function
    Public Shared Function [RemoveTag](html As String, RemoveType As RemoveType) As String
        Return RemoveTag(html, RemoveType, Nothing)
    End Function
    Public Shared Function [RemoveTag](html As String, RemoveType As RemoveType, ReservedTags As String()) As String
        ' Each RemoveType maps to the tag names whose elements are dropped with their content. ALL
        ' falls to Case Else with an empty list, which the core overload treats as targeting every
        ' tag.
        Select Case RemoveType
            Case RemoveType.Script_Style
                Return RemoveTag(html, {"script", "style"}, ReservedTags)
            Case RemoveType.Table
                Return RemoveTag(html, {"table"}, ReservedTags)
            Case RemoveType.Script_Style_Table
                Return RemoveTag(html, {"script", "style", "table"}, ReservedTags)
            Case RemoveType.A
                Return RemoveTag(html, {"a"}, ReservedTags)
            Case RemoveType.Script_Style_A
                Return RemoveTag(html, {"script", "style", "a"}, ReservedTags)
            Case Else
                Return RemoveTag(html, {}, ReservedTags)
        End Select
    End Function
    Public Shared Function [RemoveTag](html As String, RemoveTags As String()) As String
        Return RemoveTag(html, RemoveTags, Nothing)
    End Function
#End Region

    ''' <summary>
    ''' 移除Html标签
    ''' </summary>
    ''' <param name="html">html文本</param>
    ''' <param name="ReservedTags">保留内容标签的内容,eg:({"script"})</param>
    Public Shared Function [RemoveTag](html As String, RemoveTags As String(), ReservedTags As String()) As String
        If IsNull(html) Then
            Return Nothing
        End If
        Dim newRemoveTags = RemoveTags?.Select(Function(s) s.ToLower())?.ToList()
        Dim newReservedTags = ReservedTags?.Select(Function(s) s.ToLower())?.ToList()
        Dim StartIndex = 0
        Dim index = 0
        Dim MaxLength = html.Length
        Dim sb As New System.Text.StringBuilder
        Do While index < MaxLength
            index = html.IndexOf("<", index)
            If index <> -1 Then
                ' Text before each '<' is added with AppendLine, so every tag boundary becomes a
                ' line break. With the default list, "a<b>x</b>cd" gives "a", "x" and "cd" on
                ' separate lines.
                sb.AppendLine(html.Substring(StartIndex, index - StartIndex))
                StartIndex = index
            End If
            Dim BeforeLastChar = index < (MaxLength - 1)
            If index <> -1 AndAlso BeforeLastChar Then
                Dim mblankIndex = html.IndexOf(" ", index)
                Dim mFindIndex = html.IndexOf(">", index)
                Dim find = -1
                If mblankIndex = -1 Then
                    find = mFindIndex
                ElseIf mFindIndex = -1 Then
                    find = mblankIndex
                Else
                    find = Math.Min(mblankIndex, mFindIndex)
                End If
                ' The tag name runs from after '<' to the first space or '>'. So "<a href=x>"
                ' gives "a", and a closing tag keeps its slash, as in "/b".
                Dim length = find - index - 1
                ' If no space or '>' follows the '<', the loop ends and nothing from that '<'
                ' onward is emitted.
                If find = -1 OrElse ((index + 2) + length) > MaxLength Then
                    Exit Do
                End If
                Dim TagName = html.Substring(index + 1, length).ToLower()
                index = index + (length + 1)
                ' A reserved name takes priority, so a tag in both lists is kept. An empty or
                ' Nothing remove list makes every tag a removal target.
                Dim IsReserved = If(newReservedTags?.Count, 0) <> 0 AndAlso newReservedTags.Contains(TagName)
                If (If(newRemoveTags?.Count, 0) = 0) OrElse newRemoveTags.Contains(TagName) OrElse IsReserved Then
                    Dim matchStr As String = $"</{TagName}>"
                    Dim EndIndex As Integer = html.IndexOf(matchStr, index, StringComparison.OrdinalIgnoreCase)
                    ' For a reserved tag, StartIndex still points at its '<'. Skipping past the
                    ' closing tag therefore makes the next appended segment carry the whole
                    ' element, tags included.
                    If IsReserved Then
                        If EndIndex = -1 Then
                            ' With no closing tag, only the end of the opening tag is skipped, or
                            ' the last character if no '>' follows.
                            Dim findEndIndex As Integer = html.IndexOf(">", StartIndex)
                            index = If(findEndIndex = -1, MaxLength - 1, findEndIndex)
                        Else
                            index = EndIndex + matchStr.Length
                        End If
                    Else

                        ' A removal target with no closing tag ends the loop and drops everything
                        ' after it. The closing tag is found without regard to case.
                        If EndIndex = -1 Then
                            Exit Do
                        End If
                        index = EndIndex + matchStr.Length
                        StartIndex = index
                    End If
                Else
                    ' An untargeted tag loses only its markup; moving StartIndex past '>' keeps
                    ' the text that follows it.
                    Dim EndIndex As Integer = html.IndexOf(">", index)
                    If EndIndex = -1 Then
                        Exit Do
                    End If
                    index = EndIndex + 1
                    StartIndex = index
                End If
            Else
                ' Reached when no '<' remains, so the trailing text is emitted. This is skipped
                ' when the last '<' is the final character.
                If BeforeLastChar Then
                    sb.AppendLine(html.Substring(StartIndex))
                End If
                Exit Do
            End If
        Loop
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Default and the DefaultWith names are aliases sharing the values declared just before them.
    ''' </summary>
    Public Enum RemoveType
        ALL
        Script_Style
        [Default] = Script_Style
        Table
        Script_Style_Table
        DefaultWithTable = Script_Style_Table
        A
        Script_Style_A
        DefaultWithA = Script_Style_A
    End Enum
End Class
End Namespace
