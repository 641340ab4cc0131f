''' <summary>
''' Holds the program-wide settings and shared state as public module fields, with the record types
''' for reservations, NG words, OK words and no-reserve log entries. The values written here are
''' defaults, and because the fields are public and not constant, any code in the program can
''' replace them. The reservation and log structures override Equals to compare against a plain
''' string key. The reservation and word structures implement IComparable, so arrays of them can be
''' sorted with Array.Sort: reservations by start time, then app, then device, and words by their
''' text.
''' </summary>
Module 共通変数
    Public AppName As String = "TVReserveList"
    Public version As String = "v1.07g"
    Public PrimaryWidth As Integer = 1920
    Public PrimaryHeight As Integer = 1080
    Public PrimaryWidth_ini As Integer = 0
    Public sendmail_last_utime As Integer = 0 'unixtime でメール送信した最終時間を入れる

    Public NoMail_tuner_name() As String = Nothing 'TVとBSSCで録画制限容量を超えて録画できないときは、対象tunerの名前をいれる

    Public debug_mode As Integer = 0
    Public CMD_sendmail As Integer = 0
    Public CMD_log_filepath As String = ""

    Public ComboboxSearch_NoRefresh As Integer = 0

    Public do_cmd As Integer = 0

    Public TvRock_wait As Integer = 400 'リロード前に作動してないタスク終了を待つミリ秒時間
    Public TvRock_keyword_reserve_check As Integer = 0 'TvROCKのキーワード予約完了表示を５−５−９でダブり録画と表示されてるのを、ダブりでないと戻します　0=off 0以外=on
    Public TvRock_keyword_reserve_check_channels As String() = {"アニマックス", "ファミリー", "ＢＳ１１", "イレブン", "ＡＴ", "キッズ"} 'ここにリストアップされてるキーワードのみ

    Public TvRock_video_folder As String = "" 'TvRock_keyword_reserve_check のとき検索するフォルダ

    Public doDoubleNoReserve As Integer = 1 'No_Reserve登録のあとダブり
    Public doNoReserveWithinMinChk As Integer = 0 '指定分数以内の予約はNo_Reserveにする判定　0=off
    Public doNoReserveWithinMinVal As Integer = 1 '指定分数以内の予約はNo_Reserveにする判定　分数

    ''' <summary>
    ''' Colors are kept as strings in the form ColorConverter.ConvertFromString accepts, either a
    ''' known color name or a # hex value, as the parse of BackColor_Default into cellbackcolor
    ''' shows.
    ''' </summary>
    Public ForeColor_Default As String = "black"
    Public BackColor_Default As String = "#f0f0f8"
    Public BackColor_NoReserve As String = "#c8c8cc"
    Public BackColor_Recording As String = "#ffc0c4"
    Public ForeColor_Double As String = "#e05868"
    Public BackColor_Double As String = "#fff0f0"
    Public ForeColor_CheckInNoReserve As String = "#aa2222"
    Public Forecolor_NoReserve_by_NGword As String = "blue"
    Public BackColor_modifyed As String = "#ff8888"


    Public TvRock_list_URL As String = ""
    Public TvRock_html As String = ""
    Public start_ok As Integer = 0
    Public NGwordAddDay As Integer = 365 'NGword 自動登録　登録期間
    Public OKwordAddDay As Integer = 30 'OKword 自動登録　登録期間
    Public doEscape As Integer = 0 '半角スペースを使ったNOT、OR検索が標準仕様ですが...

    Public pickup_words As String = ""

    Public modify_file As String = "modify.log"
    Public NGword_file As String = "NGword.txt"
    Public OKword_file As String = "OKword.txt"

    Public log_toNoReserve() As log_toNoReservestructure = Nothing 'ログ保管用　録画済みファイルの名称から録画日時、録画局の登録で使う
    Public Run_App As String = ""
    Public Run_App_ex As String = ""

    Public VideoPath As String = ""

    ''' <summary>
    ''' Declared without a size, so this is Nothing until code assigns an array.
    ''' </summary>
    Public reserve_list() As spReserve3structure '予約を管理する構造体
    Public NGword_list() As ngwordstructure
    Public OKword_list() As okwordstructure
    Public Structure log_toNoReservestructure
        Public nowdate_str As String '取得時の世界時間
        Public modify_str As String 'modify.log 世界時間
        Public startdate_str As String '録画ファイル名にある日時世界時間
        Public station As String '録画局
        Public title As String 'タイトル
        Public NGword As String 'NGキーワード
        Public NGstation As String 'NG対象局
        Public NGhour As String 'NG時間
        Public indexofstr As String '予約一覧.csv　一行
        Public byDouble As Integer ' 1=ダブりによるもの
        Public isNew As Integer ' 0=リロード時プログラムによるログ　1=自動登録によるログ
        ''' <summary>
        ''' obj is converted implicitly to String and matches when it equals indexofstr, the stored
        ''' CSV line. A Nothing argument returns False because VB compares Nothing as equal to the
        ''' empty string.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim x As String = obj
            If x = "" Then
                Return False 'nullとの比較
            ElseIf indexofstr = x Then
                Return True 'xと同じときにはTrueを返す
            Else
                Return False
            End If
        End Function
    End Structure
    ''' <summary>
    ''' Holds one reservation. Only startt, _app and _device take part in ordering, and only yid
    ''' takes part in equality.
    ''' </summary>
    Public Structure spReserve3structure
        Implements IComparable
        Public _app As String
        Public _num As String
        Public _enable As String
        Public _computer As String
        Public _device As String
        Public _refollow As String
        Public _ended As String
        Public _yoyaku_str As String
        Public _kensaku As String
        Public _yoyakunichiji As String
        Public _channel As String
        Public _title As String
        Public _n_sid As String
        Public _n_fsid As String
        Public _n_tsid As String
        Public _n_eid As String
        Public _n_yid As String
        Public _n_tvmaid_status As String
        Public _n_tvmaid_auto As String
        Public NoReserveByNGword As String
        Public NoReserveByNGword_isNew As Integer
        Public IsHitKeywordInNoReserve As Integer
        Public IsDouble As Integer
        Public rsv_str As String
        Public yid As String
        Public kensaku_link As String
        Public startt As Integer 'unixtime
        Public endt As Integer 'unixtime
        ''' <summary>
        ''' Orders by startt, then _app, then _device. For example, two entries both starting at
        ''' 1000 with _app "A" and "B" sort "A" first, and _device is consulted only when _app also
        ''' ties.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Dim val As Integer = startt.CompareTo(CType(obj, spReserve3structure).startt)
            If val = 0 Then '開始時間が同じならアプリケーション名順にする
                val = _app.CompareTo(CType(obj, spReserve3structure)._app)
                If val = 0 Then
                    val = _device.CompareTo(CType(obj, spReserve3structure)._device)
                    Return val
                Else
                    Return val
                End If
            Else
                Return val
            End If
        End Function
        ''' <summary>
        ''' Equality works against a string: it is true only when the argument equals yid. Nothing
        ''' or an empty argument gives False.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim x As String = obj
            If x = "" Then
                Return False 'nullとの比較
            ElseIf yid = x Then
                Return True 'xと同じときにはTrueを返す
            Else
                Return False
            End If
        End Function
    End Structure
    ''' <summary>
    ''' Upper bounds in VB are inclusive, so this is a 12 by 51 grid of cells.
    ''' </summary>
    Public grid_dummy(11, 50) As cellstructure

    Public Structure cellstructure
        Public text As String
        Public fc As System.Drawing.Color
        Public bc As System.Drawing.Color
    End Structure
    ''' <summary>
    ''' Sorted by NGword alone; NGstation, NGhour and the hit statistics play no part in the order.
    ''' </summary>
    Public Structure ngwordstructure
        Implements IComparable
        Public NGword As String
        Public NGstation As String
        Public NGhour As String
        Public limit_time As Integer
        Public hit_count As Integer
        Public last_hit_time As Integer
        Public Last_hit_title As String
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Return NGword.CompareTo(CType(obj, ngwordstructure).NGword)
        End Function
    End Structure
    Public Structure okwordstructure
        Implements IComparable
        Public OKword As String
        Public limit_time As Integer
        Public hit_count As Integer
        Public Last_hit_time As Integer
        Public Last_hit_title As String
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Return OKword.CompareTo(CType(obj, okwordstructure).OKword)
        End Function
    End Structure
    Public textcolor As System.Drawing.Color = System.Drawing.Color.Black
    ''' <summary>
    ''' The default of BackColor_Default, parsed once; a later ini value does not change it.
    ''' </summary>
    Public cellbackcolor As System.Drawing.Color = CType(New System.Drawing.ColorConverter().ConvertFromString(BackColor_Default), System.Drawing.Color)
End Module
