' Tidies the chapter files that sit beside recorded .ts videos under VideoPath. It first moves
' top-level .chapter files into VideoPath\chapters. It then checks each file there against every
' .ts file found below VideoPath: a chapter whose video was found only in a subfolder is moved to
' that subfolder's chapters folder, and one with no video of the same name is deleted. Each file
' has its own Try, so a failure is logged and the loop goes on.
Option Strict Off
Option Explicit On

Imports System.IO

Module モジュール_chapter更新日時整理

    'chapter更新日時整理
    Public Sub edit_chapters()

        Dim i As Integer
        Dim vids() As String

        i = 0
        If VideoPath.Length > 0 Then    'ビデオフォルダが登録されているかチェック

            ' Work runs only when folder_exist returns exactly 1; otherwise only a log line is
            ' written.
            If folder_exist(VideoPath & "\chapters") = 1 Then

                Call log1write(".chapterをchaptersフォルダに移動します", 0)
                For Each f_p As String In System.IO.Directory.GetFiles(VideoPath, "*.chapter", System.IO.SearchOption.TopDirectoryOnly)
                    Try
                        Dim d_p As String = f_p.Replace(VideoPath, VideoPath & "\chapters")
                        ' The target is removed first because File.Move throws when the
                        ' destination already exists.
                        Call deletefile(d_p)
                        System.IO.File.Move(f_p, d_p)
                        Call log1write(f_p & "をchaptersフォルダに移動しました", 0)
                    Catch ex As Exception
                        Call log1write(f_p & "のchaptersフォルダへの移動中にエラーが発生しました。" & ex.Message, 0)
                    End Try
                Next

                Call log1write(".chapterのchaptersフォルダへの移動が完了しました", 0)

                Call log1write("chapterファイルを整理します", 0)

                '全てのtsファイルを取得してファイル名のみ配列に格納
                vids = System.IO.Directory.GetFiles(VideoPath, "*.ts", System.IO.SearchOption.AllDirectories)

                If vids Is Nothing = False Then

                    ' GetFiles returns an empty array when no .ts exists, so this array is empty
                    ' too and every chapter file is deleted.
                    Dim vids_leaf(vids.Length - 1) As String

                    For i = 0 To vids.Length - 1
                        vids_leaf(i) = System.IO.Path.GetFileName(vids(i))
                    Next

                    'chaptersフォルダ以下のchapterファイル一覧を作成
                    For Each f_c As String In System.IO.Directory.GetFiles(VideoPath & "\chapters", "*.chapter")
                        'chapterに対応するts名
                        Try
                            Dim ts_path As String = System.IO.Path.Combine(VideoPath, System.IO.Path.GetFileName(f_c)).Replace(".chapter", ".ts")
                            ' This is a whole-path string match. For example, chapters\abc.chapter
                            ' maps to VideoPath\abc.ts, and if that path is listed the chapter
                            ' stays put.
                            If Array.IndexOf(vids, ts_path) < 0 Then
                                '移動先ディレクトリ変更が行われているかチェック
                                Dim ts_leaf As String = System.IO.Path.GetFileName(ts_path)
                                ' IndexOf takes the first matching leaf name. For example,
                                ' VideoPath\sub\abc.ts sends the chapter to
                                ' VideoPath\sub\chapters\abc.chapter.
                                Dim ts_i As Integer = Array.IndexOf(vids_leaf, ts_leaf)
                                If ts_i >= 0 Then
                                    Dim move_to As String = System.IO.Path.GetDirectoryName(vids(ts_i)) & "\chapters"
                                    If folder_exist(move_to) <= 0 Then
                                        System.IO.Directory.CreateDirectory(move_to)
                                    End If
                                    Dim d_p As String = move_to & "\" & vids_leaf(ts_i).Replace(".ts", ".chapter")
                                    Call deletefile(d_p)
                                    System.IO.File.Move(f_c, d_p)
                                    Call log1write(vids_leaf(ts_i).Replace(".ts", ".chapter") & "を" & d_p & "に移動しました", 0)
                                Else
                                    Call deletefile(f_c)
                                    Call log1write("対応するtsファイルが存在しないので" & f_c & "を削除しました", 0)
                                End If
                            End If
                        Catch ex As Exception
                            Call log1write(f_c & "の整理中にエラーが発生しました。" & ex.Message, 0)
                        End Try
                    Next f_c
                End If

                Call log1write("chapterファイルの整理が完了しました", 0)

            Else

                Call log1write(VideoPath & "\chaptersフォルダが見つかりません", 0)   'chaptersフォルダの存在チェック

            End If

        End If

    End Sub

End Module
