Option Strict Off
Option Explicit On

Module M_汎用

    'タイトルに録画しない条件のキーワードが含まれるかチェックする関数
    Public Function check_keywords_in_NoReserve(ByVal title As String) As Integer

        Dim i As Integer
        Dim spl() As String

        i = 0
        ' Returns 1 at the first keyword found in the title, and 0 when none match or when the
        ' title or keyword list is empty.
        check_keywords_in_NoReserve = 0
        If title.Length > 0 AndAlso Trim(pickup_words).Length > 0 Then
            ' Ideographic and full-width commas become ASCII commas, so any of the three can
            ' separate keywords.
            spl = pickup_words.Replace("、", ",").Replace("，", ",").Split(","c) '分割した文字列の取得

            If spl Is Nothing = False Then

                For i = 0 To spl.Length - 1

                    If System.Text.RegularExpressions.Regex.IsMatch(title, escape_seikihyougen(spl(i))) Then
                        check_keywords_in_NoReserve = 1
                        Exit For
                    End If
                Next
            End If
        End If

    End Function

End Module
