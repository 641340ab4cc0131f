''' <summary>
''' Decides whether a program title matches a keyword expression, returning 1 for a match, 0 for no
''' match, or a negative code when the expression cannot be evaluated. M_is_match normalises the
''' expression, then repeatedly asks M_if_uchikakko for an innermost parenthesised group, evaluates
''' it and writes the result back as a marker token, so groups are reduced inside-out. Each group
''' and the final flat expression go through M_is_match_and_or_not, which splits off a NOT part, and
''' then M_is_match_and_or, which tests each word against the title as an escaped regular
''' expression.
''' </summary>
Module モジュール_パターンマッチ
    Function M_is_match(ByVal title As String, ByVal key_str As String) As Integer
        Dim ret As Integer = 0

        ' An escaped \( or \) in the keyword and every half-width parenthesis in the title become
        ' full-width, so escaped parentheses match title text while unescaped ones stay free for
        ' grouping.
        key_str = key_str.Replace("\(", "（")
        key_str = key_str.Replace("\)", "）")
        title = title.Replace("(", "（")
        title = title.Replace(")", "）")

        ' Padding with spaces lets the lowercase operators below be found even at either end of
        ' the expression.
        key_str = key_str.Replace("　", " ")
        key_str = " " & key_str & " "
        key_str = M_cut_double_space(key_str)
        'スペースの無い" not "が引っかかるけど、ＡとＢの間には" "はあるから良いだろう..
        key_str = key_str.Replace(" not ", " NOT ")
        key_str = key_str.Replace(" and ", " AND ")
        key_str = key_str.Replace(" or ", " OR ")

        key_str = Trim(key_str)

        Dim tarr As String() = M_if_uchikakko(key_str)
        Dim ikk_count As Integer = 0

        ' At most ten groups are reduced, and any group left after that is evaluated as plain text
        ' by the final call. A negative group result is returned at once.
        While tarr(0).Length > 0 And ikk_count < 10
            Dim ikk_no As Integer = Val(tarr(2))
            ret = M_is_match_and_or_not(title, tarr(0))
            If ret = 1 Then
                ' The group plus its two parentheses, starting at ikk_no, is replaced by a marker.
                ' For a title containing A and C, "A (B OR C)" becomes "A %$", which then matches.
                ' %^ has no special case and is tested like any other word.
                key_str = key_str.Substring(0, ikk_no) & " %$ " & key_str.Substring(ikk_no + tarr(0).Length + 2)
            ElseIf ret = 0 Then
                key_str = key_str.Substring(0, ikk_no) & " %^ " & key_str.Substring(ikk_no + tarr(0).Length + 2)
            Else
                Return ret
            End If

            key_str = M_cut_double_space(key_str)
            key_str = Trim(key_str)

            tarr = M_if_uchikakko(key_str)
            ikk_count += 1
        End While

        ret = M_is_match_and_or_not(title, key_str)
        Return ret
    End Function
    Function M_is_match_and_or_not(ByVal title As String, ByVal key_str As String) As Integer
        Dim ret As Integer = 0
        Dim ret_NOTmatch As Integer = 0
        Dim i As Integer = 0

        key_str = " " & key_str & " "
        key_str = M_cut_double_space(key_str)

        Dim Not_key_str As String = ""

        ' Only the first NOT splits the expression, and everything after it forms the exclusion. A
        ' leading NOT leaves the positive part empty, and that empty part counts as a match.
        Dim ii As Integer = key_str.IndexOf(" NOT ")
        If ii >= 0 Then
            Not_key_str = key_str.Substring(ii + 4)
            If ii > 0 Then
                key_str = key_str.Substring(0, ii + 1)
            Else
                key_str = ""
            End If
        End If

        If key_str.Length > 0 Then
            ret = M_is_match_and_or(title, Trim(key_str))
        Else
            ret = 1
        End If

        If ret = 1 And Not_key_str.Length > 0 Then 'NOT条件がある場合
            ' An OR inside the exclusion becomes AND, so "A NOT B OR C" rejects a title only when
            ' both B and C hit. Without OR the words are joined by OR, so "A NOT B C" rejects a
            ' title containing B or C.
            If Not_key_str.IndexOf(" OR ") >= 0 Then
                Dim not_arr As String() = Not_key_str.Split(" ")
                Dim not_err_count As Integer = 0
                For i = 0 To not_arr.Length - 1
                    If not_arr(i).IndexOf(" ") >= 0 Then
                        not_err_count = 1
                        Exit For
                    End If
                Next
                If not_err_count = 0 Then
                    Not_key_str = " " & Trim(Not_key_str.Replace(" OR ", " AND ")) & " "
                Else
                    ret = -4
                End If
            Else
                Not_key_str = Trim(Not_key_str)
                Not_key_str = Not_key_str.Replace(" AND ", " ")
                Not_key_str = Not_key_str.Replace(" ", " OR ")
            End If
            ret_NOTmatch = M_is_match_and_or(title, Trim(Not_key_str))
            If ret_NOTmatch = 1 Then
                ret = 0
            ElseIf ret_NOTmatch = 0 Then
                ret = 1
            End If
        End If
        Return ret
    End Function

    Function M_is_match_and_or(ByVal title As String, ByVal key_str As String) As Integer
        Dim ret As Integer = 0
        Dim i As Integer = 0
        Dim key_arr As String() = Nothing
        Dim and_instr As Integer = 0
        Dim match_count As Integer

        key_str = M_cut_double_space(key_str)
        If key_str.Length > 0 Then
            If key_str.IndexOf("or ") = 0 Or key_str.IndexOf("OR ") = 0 Then
                key_str = " " & key_str
            End If
            key_str = key_str.Replace(" or ", " OR ")

            ' Any OR turns the whole expression into an OR list, so "A B OR C" is evaluated as A
            ' or B or C; mixing AND with OR needs parentheses.
            If key_str.IndexOf(" OR ") >= 0 Then 'ORの時必ずO worD の様に大文字で区切る仕様

                and_instr = 1
                key_arr = key_str.Split(" ")
                For i = 0 To key_arr.Length - 1
                    If key_arr(i).IndexOf(" ") >= 0 Then
                        ret = -1
                        Return ret
                    End If
                Next
                key_arr = Array.FindAll(key_arr, Function(w) w <> "OR") '演算子のORは語として照合しない

            Else
                If key_str.IndexOf("and ") = 0 Or key_str.IndexOf("AND ") = 0 Then
                    key_str = " " & key_str
                End If
                key_str = key_str.Replace(" and ", " AND ")
                key_str = key_str.Replace(" AND ", " ")
                key_str = M_cut_double_space(key_str)
                key_arr = key_str.Split(" ")
            End If
            match_count = 0
            For i = 0 To key_arr.Length - 1
                If key_arr.Length > 0 Then
                    ' The word "*" always counts as a hit. Any other word goes through
                    ' escape_seikihyougen before Regex.IsMatch, and %$ from a true group also
                    ' counts as a hit.
                    If key_arr(i) = "*" Then
                        match_count += 1
                    ElseIf System.Text.RegularExpressions.Regex.IsMatch(title, escape_seikihyougen(key_arr(i))) Or key_arr(i) = "%$" Then
                        match_count += 1
                    End If
                Else
                    ret = -3
                    Return ret
                End If
            Next

            If and_instr = 0 Then 'AND または単独キーワード
                ' For example, "Weekend News" against "Weekend News Special" gives two hits for
                ' two words and returns 1; in OR mode one hit is enough.
                If match_count = key_arr.Length Then
                    ret = 1
                End If
            ElseIf and_instr = 1 Then 'OR
                If match_count > 0 Then
                    ret = 1
                End If
            End If
        Else
            ret = -2

        End If

        Return ret
    End Function
    Function M_cut_double_space(ByVal s As String) As String
        s = System.Text.RegularExpressions.Regex.Replace(s, "\s+", " ")
        Return s
    End Function
    ''' <summary>
    ''' Returns a String array: element 0 is the innermost group's text, element 1 is the text with
    ''' that group removed, and element 2 is the index of its opening parenthesis. When no group
    ''' exists, element 0 is "" and element 2 is "-1".
    ''' </summary>
    Function M_if_uchikakko(ByVal txt As String)
        Dim ret(2) As String
        ret(0) = ""
        ret(1) = txt
        ret(2) = "-1"


        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 0
        i = txt.IndexOf("(")
        While i >= 0
            j = txt.IndexOf(")", i + 1)
            k = txt.IndexOf("(", i + 1)
            ' And binds tighter than Or, so a group is taken when its ")" comes before the next
            ' "(" or no "(" follows. For "(A (B) C)" the "(" at 0 is skipped and "B" at index 3 is
            ' returned.
            If j > 0 And k > 0 And j < k Or k < 0 And j > 0 Then
                ret(0) = txt.Substring(i + 1, j - i - 1)
                Try
                    ret(1) = txt.Substring(0, i) & txt.Substring(j + 1)
                Catch ex As Exception
                    '対になっていない全角/半角括弧があると
                    ret(1) = txt.Substring(0, i)
                End Try
                Exit While
            End If
            i = txt.IndexOf("(", i + 1)
        End While
        ret(2) = i.ToString

        Return ret
    End Function
End Module
