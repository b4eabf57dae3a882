' Holds program-wide settings and lookup tables, and keeps window bounds and single string values
' under one key in the current user's registry hive. RegSave and RegLoad work as a pair for each
' form: every value name is the form's Name followed by Top, Left, Width or Height. A form
' therefore has to keep the same Name between sessions to find its saved bounds. RegSaveEx and
' RegLoadEx store and read any named string under the same key. The save methods create the key
' when it is missing, while the load methods tolerate its absence and leave existing values in
' place.
Imports Microsoft.Win32

Module Module1
    ''' <summary>
    ''' Subkey path under HKEY_CURRENT_USER that all four registry methods share; changing it
    ''' strands every value saved under the old path.
    ''' </summary>
    Public Const gREGKEY As String = "software\YamarecoPictureHack" '使用するレジストリのキー
    ''' <summary>
    ''' Uses the description|pattern pair format of file dialog filters: the first pair limits the
    ''' list to .csv files, the second shows every file.
    ''' </summary>
    Public strFilter As String = "CSVファイル|*.csv|全てのファイル|*.*" 'ofdで使う
    ''' <summary>
    ''' GetEncoding("UTF-8") gives the UTF-8 encoding, kept here as one shared instance.
    ''' </summary>
    Public enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("UTF-8")
    ''' <summary>
    ''' Table of 80 rows by three columns, indexed as (row, column): column 0 is a Japanese label,
    ''' column 1 the text token, column 2 a GIF file name. Row 0 uses the same string for label and
    ''' token; the other rows use either a short emoticon-style token or a bracketed [[name]] token.
    ''' </summary>
    Public gicon As String(,) = {
            {" (★) ", " (★) ", "user.gif"},
            {"ニッ", ":-D", "smil3dbd4d4e4c4f2.gif"},
            {"にっこり", ":-)", "smil3dbd4d6422f04.gif"},
            {"シュン", ":-(", "smil3dbd4d75edb5e.gif"},
            {"エッ!?", ":-o", "smil3dbd4d8676346.gif"},
            {"ん？", ":-?", "smil3dbd4d99c6eaa.gif"},
            {"フフッ", "8-)", "smil3dbd4daabd491.gif"},
            {"げらげら", ":lol:", "smil3dbd4dbc14f3f.gif"},
            {"むぅ", ":-x", "smil3dbd4dcd7b9f4.gif"},
            {"べー", ":-P", "smil3dbd4ddd6835f.gif"},
            {"はー", ":oops:", "smil3dbd4df1944ee.gif"},
            {"しくしく", ":cry:", "smil3dbd4e02c5440.gif"},
            {"カーッ", ":evil:", "smil3dbd4e1748cc9.gif"},
            {"ふんふん", ":roll:", "smil3dbd4e29bbcc7.gif"},
            {"ウィンク", ";-)", "smil3dbd4e398ff7b.gif"},
            {"もう１杯", ":pint:", "smil3dbd4e4c2e742.gif"},
            {"こらこら", ":hammer:", "smil3dbd4e5e7563a.gif"},
            {"これだっ！", ":idea:", "smil3dbd4e7853679.gif"},
            {"車", "[[car]]", "smil46997c161e93e.gif"},
            {"家", "[[home]]", "smil898891cc8b13588f515d4bb54f7b2c90.gif"},
            {"こたつ", "[[kotatu]]", "smil4699abea79fd9.gif"},
            {"カメラ", "[[camera]]", "smil78db6350c1ab92577f9757c9be14a23b.gif"},
            {"CD/DVD", "[[cd]]", "smil4699ac1061ace.gif"},
            {"クリップ", "[[clip]]", "smil4699ac23d95ad.gif"},
            {"はさみ", "[[cut]]", "smil4699ac3a1fdd9.gif"},
            {"電卓", "[[dentaku]]", "smil4699ac87c8867.gif"},
            {"洗濯物／シャツ", "[[tee]]", "smil4699acadadc4b.gif"},
            {"鉛筆", "[[pencil]]", "smil4699acc0055c9.gif"},
            {"消しゴム", "[[eraser]]", "smil4699acd8cb2d6.gif"},
            {"ビール", "[[beer]]", "smildb4ee3481870be09c09d0b25fd136c40.gif"},
            {"カップ／コーヒー", "[[cup]]", "smil4699ad1c38de5.gif"},
            {"ハンバーガー", "[[burger]]", "smil4699ad8db5b05.gif"},
            {"牛乳", "[[milk]]", "smil4699ada21498b.gif"},
            {"お茶", "[[ocha]]", "smil4699add9347b1.gif"},
            {"パン", "[[bread]]", "smil4699ade5e6bcb.gif"},
            {"プリン", "[[pudding]]", "smil4699adf362f06.gif"},
            {"リンゴ", "[[apple]]", "smild8961762e73a5e6bdce087458489c686.gif"},
            {"寿司（エビ）", "[[susi]]", "smil4699ae238c916.gif"},
            {"ケーキ", "[[cake]]", "smil4699aec7f119b.gif"},
            {"ショートケーキ", "[[short-cake]]", "smil4699aeeb1f3b7.gif"},
            {"時計", "[[clock]]", "smil4699af0959e80.gif"},
            {"カレンダー", "[[calendar]]", "smil4699af3879c4e.gif"},
            {"ペンギン", "[[tux]]", "smil4699af4f50535.gif"},
            {"犬", "[[dog]]", "smil4699af5c83a17.gif"},
            {"もみじ", "[[momiji]]", "smil4699af702bcac.gif"},
            {"タケノコ", "[[takenoko]]", "smil4699afa357df6.gif"},
            {"もみじマーク", "[[momiji-mk]]", "smil4699afd4558f9.gif"},
            {"若葉マーク", "[[wakaba-mk]]", "smil4699afe9cfb02.gif"},
            {"音符", "[[audio]]", "smil4699affd88f0a.gif"},
            {"ベル", "[[bell]]", "smil4699b00b7300e.gif"},
            {"ハートマーク", "[[heart]]", "smil4699b01c89057.gif"},
            {"電球／アイデア", "[[idea]]", "smil4699b03a3af99.gif"},
            {"星", "[[star]]", "smil4699b048b033b.gif"},
            {"ゲーム", "[[game]]", "smil4699b06970dac.gif"},
            {"パソコン", "[[pc]]", "smil4699b079056e4.gif"},
            {"メール", "[[mail]]", "smil4699b08781fb9.gif"},
            {"電話", "[[phone]]", "smil4699b094a6a2e.gif"},
            {"テレビ", "[[tv]]", "smil4699b0a5d2a0a.gif"},
            {"バスケット", "[[basket]]", "smil4699b0b76e941.gif"},
            {"ラケット", "[[racket]]", "smil4699b0d79d0c7.gif"},
            {"サッカー", "[[soccer]]", "smil4699b10067720.gif"},
            {"晴れ", "[[wt-clear]]", "smil4699b12451915.gif"},
            {"曇り時々晴れ", "[[wt-fc]]", "smil4699b145f0593.gif"},
            {"曇り", "[[wt-cloud]]", "smil4699b1629af9a.gif"},
            {"雨", "[[wt-rain]]", "smil4699b1733bcdf.gif"},
            {"雪", "[[wt-snow]]", "smil4699b18deba80.gif"},
            {"温泉", "[[spa]]", "smil46e692ddbe88c.gif"},
            {"木", "[[tree]]", "smil63b3a54a394f69109702812bbfb810b3.gif"},
            {"桜の花", "[[sakura]]", "smild4fa01db38b7214939f33c81577c887a.gif"},
            {"花", "[[flower]]", "smil10884a75d246a85ec4298f79e3506da8.gif"},
            {"山", "[[mountain1]]", "smil57f2c8ab0fb38ef415752b4c15b1fe4f.gif"},
            {"山（夕暮れ）", "[[mountain2]]", "smil23ffc6dd5d9496963c8cf639e5ab1dc4.gif"},
            {"おにぎり", "[[riceball]]", "smil9926124f1046231db91bd4ab61e62659.gif"},
            {"汗", "[[sweat]]", "smil7eeafacc86ed084f521e9ab461823577.gif"},
            {"電車", "[[train]]", "smil35ea269da4937f4165097a5498009d8f.gif"},
            {"お酒", "[[bottle]]", "smil81f4f3ab1a6ec083338690c560c48ec1.gif"},
            {"急ぐ", "[[dash]]", "smileb656b67972ce303ff03a912c22e7532.gif"},
            {"富士山", "[[fuji]]", "smil7e5321b2e11aea2d4ccf24288be75639.gif"},
            {"ピース／チョキ", "[[scissors]]", "smilf991f5109695ef476291c29858c1b06a.gif"},
            {"パンチ", "[[punch]]", "smil06507e34c18bc717ea45204a398b43a2.gif"}
    }

    ''りじすとりへ保存
    Public Sub RegSave(frm As System.Windows.Forms.Form)
        Dim reg1 As RegistryKey
        Dim strName As String

        ' CreateSubKey opens the key with write access, creating it first if absent, so the
        ' SetValue calls succeed even on the first run.
        reg1 = Registry.CurrentUser.CreateSubKey(gREGKEY)
        strName = frm.Name

        ' Restoring the window first makes Location, Width and Height report normal bounds; read
        ' from a maximized or minimized window they would save that state's geometry instead.
        frm.WindowState = FormWindowState.Normal
        ' Integers are stored as DWORD values; for a form named frmPicture the value names are
        ' frmPictureTop, frmPictureLeft, frmPictureWidth and frmPictureHeight.
        reg1.SetValue(strName & "Top", frm.Location.Y)
        reg1.SetValue(strName & "Left", frm.Location.X)
        reg1.SetValue(strName & "Width", frm.Width)
        reg1.SetValue(strName & "Height", frm.Height)

        reg1.Close()
    End Sub

    ''りじすとりから読込
    Public Sub RegLoad(frm As System.Windows.Forms.Form)
        Dim reg1 As RegistryKey
        Dim strName As String

        ' OpenSubKey returns Nothing when nothing has been saved yet; each GetValue below then
        ' throws, the exception is swallowed, and the form keeps its designer position and size.
        reg1 = Registry.CurrentUser.OpenSubKey(gREGKEY)
        strName = frm.Name

        Try
            ' Each value has its own Try, so a missing or unconvertible entry skips only that
            ' property; CInt turns the stored DWORD back into an Integer.
            If Not IsNothing(reg1.GetValue(strName & "Top")) Then
                frm.Top = CInt(reg1.GetValue(strName & "Top"))
            End If
        Catch ex As Exception
        End Try

        Try
            If Not IsNothing(reg1.GetValue(strName & "Left")) Then
                frm.Left = CInt(reg1.GetValue(strName & "Left"))
            End If
        Catch ex As Exception
        End Try

        Try
            ' Because the Try blocks are separate, a failing Width entry does not stop Height from
            ' being applied.
            If Not IsNothing(reg1.GetValue(strName & "Width")) Then
                frm.Width = CInt(reg1.GetValue(strName & "Width"))
            End If
        Catch ex As Exception
        End Try

        Try
            If Not IsNothing(reg1.GetValue(strName & "Height")) Then
                frm.Height = CInt(reg1.GetValue(strName & "Height"))
            End If
        Catch ex As Exception
        End Try
        ' Close is wrapped because reg1 is Nothing when the key does not exist.
        Try
            reg1.Close()
        Catch ex As Exception
        End Try

    End Sub

    ''りじすとりから読込
    Public Function RegLoadEx(key As String) As String
        Dim reg1 As RegistryKey
        Dim result As String = ""

        ' Returns the empty string when the key or the named value is missing, so a caller cannot
        ' tell a stored empty string from an absent one.
        reg1 = Registry.CurrentUser.OpenSubKey(gREGKEY)

        Try
            If Not IsNothing(reg1.GetValue(key)) Then
                ' CStr converts whatever type is stored; a DWORD value, for example, comes back as
                ' its decimal text.
                result = CStr(reg1.GetValue(key))
            End If
        Catch ex As Exception
        End Try
        Try
            reg1.Close()
        Catch ex As Exception
        End Try

        Return result
    End Function

    ''りじすとりへ保存
    Public Sub RegSaveEx(key As String, value As String)
        Dim reg1 As RegistryKey
        ' Creates the key if needed; the String argument is stored as a REG_SZ value, replacing
        ' any earlier value of that name, which RegLoadEx later reads back.
        reg1 = Registry.CurrentUser.CreateSubKey(gREGKEY)

        reg1.SetValue(key, value)

        reg1.Close()
    End Sub

End Module
