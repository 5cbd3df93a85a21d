' Shared helper module for the rest of the program: tax and rounding arithmetic, parsing of
' digits, delimited fields and key=value text, byte-width-aware truncation and line wrapping, a
' calendar built on the ST_DATE structure, file and log helpers, reversible encodings and ciphers,
' and a time-stamped ID code with its checker. The date routines validate with Cmn_isDate, move
' one day at a time through Cmn_GetForeDay or Cmn_GetBackDay, compare with ymdcmp and datecmp, and
' fill the week and era fields through Cmn_GetWarekiData, which reads its own fixed era tables.
' The only module-level state the code changes is wareki_entry and wareki_base, filled in order by
' Cmn_SetWarekiBaseData and rewound by Cmn_InitWarekiData. Tax functions branch on the C_TAX_*
' constants declared at the end and round through Cmn_RoundControl. GetUserIDCode and
' CheckUserIDCode share szIDTimeTable and one digit layout, so they must change together.
Option Strict Off
Option Explicit On
Imports System.Text

Imports System.Security.Cryptography

Module common
    ''' <summary>
    ''' Omission and RoundOff are tenths added before Fix: 0 truncates and 0.5 rounds half up;
    ''' Upvaluation raises any fraction. Example: 100.3 gives 100, 100 and 101. Fix cuts toward
    ''' zero, so these meanings hold for amounts of zero or more.
    ''' </summary>
    Public Enum FractionalPart As Byte   '小数点以下
        Omission = 0                    '切り捨て
        RoundOff = 5                    '四捨五入
        Upvaluation = 9                 '切り上げ
    End Enum
    Public Const PATHSIZE As Long = 1024        'パス用文字列の長さ

    'ここより下の日付に関する一連の処理は
    'システム日付に影響を受けないように設定
    '関数内で、Now を直接参照せず、下記の
    '関数を経由して取り出すようにする。
    '====================================================
    '以下の変数と関数はシステム日付の吸収現象を防ぐためのもの
    '====================================================
    Dim wareki_entry As Integer
    ''' <summary>
    ''' wareki_base is declared with this upper bound, and VB bounds are inclusive, so it has 11
    ''' slots (0 to 10); Cmn_SetWarekiBaseData stops once wareki_entry reaches this value, so at
    ''' most slots 0 to 9 are filled.
    ''' </summary>
    Const WAREKI_MAXINDEX As Integer = 10
    ''' <summary>
    ''' Calendar value passed between the date helpers: year, month and day are Gregorian, week is 1
    ''' (Sunday) to 7 from Weekday, gengo and gen hold the era name and its letter, nen the year
    ''' within that era, and year2, month2 and day2 hold a second date checked by Cmn_isDate2.
    ''' </summary>
    Public Structure ST_DATE
        Dim year As Integer
        Dim month As Integer
        Dim day As Integer
        Dim week As Integer
        Dim gengo As String
        Dim gen As String
        Dim nen As Integer
        Dim hour As Integer
        Dim minute As Integer
        Dim second As Integer
        Dim year2 As Integer
        Dim month2 As Integer
        Dim day2 As Integer
        ''' <summary>
        ''' Zeroes the date, time and second-date fields only; week, nen, gengo and gen keep their
        ''' values, so code that needs them current must call Cmn_GetWarekiData again.
        ''' </summary>
        Sub init()
            year = 0 : month = 0 : day = 0
            hour = 0 : minute = 0 : second = 0
            year2 = 0 : month2 = 0 : day2 = 0
        End Sub
    End Structure
    ''' <summary>
    ''' One era-start entry for wareki_base: the Gregorian date the era begins plus its name and
    ''' short form, as stored by Cmn_SetWarekiBaseData.
    ''' </summary>
    Structure ST_WAREKI
        Dim year As Integer
        Dim month As Integer
        Dim day As Integer
        Dim gengo As String
        Dim gen As String
    End Structure
    ''' <summary>
    ''' Filled only through Cmn_SetWarekiBaseData; Cmn_GetWarekiData and Cmn_GetSeirekiData use
    ''' their own local tables rather than this array.
    ''' </summary>
    Dim wareki_base(WAREKI_MAXINDEX) As ST_WAREKI

    Structure ST_TIME
        Dim hour As Integer
        Dim minute As Integer
        Dim second As Integer
    End Structure

    '変数デバッグ用メッセージボックス表示ルーチン
    Sub Com_Debug(ByVal str As String)
        MsgBox(str, MsgBoxStyle.Information, "Debug Message")
    End Sub
    Sub Com_CriticalMessage(ByVal str As String)
        MsgBox(str, MsgBoxStyle.Critical, "重大なエラー")
    End Sub
    Public Function cmn_CInt(ByVal val As String) As Integer
        Dim iRet As Integer
        Try
            ' With Option Strict Off the string is converted implicitly; text that does not
            ' convert, such as "" or "ab", throws, the exception is swallowed and iRet stays at
            ' its default 0.
            iRet = val
        Catch ex As Exception

        End Try
        Return iRet
    End Function

    ''' <summary>
    ''' Rounds half away from zero to iDigits decimal places by scaling, shifting by 0.5 in the
    ''' direction of the sign, then flooring or ceiling. Example: 1.25 with 1 digit gives 12.5+0.5 =
    ''' 13, so 1.3; -1.25 gives -13, so -1.3. Zero takes the second branch and stays 0.
    ''' </summary>
    Public Function Cmn_ToHalfAdjust(ByVal dValue As Double, ByVal iDigits As Integer) As Double
        Dim iRoundDigits As Double = Math.Pow(10, iDigits)

        If dValue > 0 Then
            Return Math.Floor((dValue * iRoundDigits) + 0.5) / iRoundDigits
        Else
            Return Math.Ceiling((dValue * iRoundDigits) - 0.5) / iRoundDigits
        End If
    End Function
    '税込額を求める
    Public Function Cmn_TaxIncluded(ByVal Amount As Decimal, ByVal TaxRate As Double, ByVal FractionalPartValue As FractionalPart) As Decimal
        ' Upvaluation goes through Decimal Ceiling so any fraction raises the result; the other
        ' modes use Fix with the tenths offset described on FractionalPart. Example: 105 at rate
        ' 10 gives 115.5, so Omission 115, RoundOff 116 and Upvaluation 116.
        If FractionalPartValue = FractionalPart.Upvaluation Then Return Math.Ceiling(CDec(CDbl(Amount) * (1 + TaxRate / 100)))
        Return Fix(CDbl(Amount) * (1 + TaxRate / 100) + FractionalPartValue / 10)
    End Function
    ''' <summary>
    ''' Same rounding as Cmn_TaxIncluded applied to an amount already computed; Fix yields a whole
    ''' Double which the Integer return then converts. Example: 79.2 gives 79 with Omission, 79 with
    ''' RoundOff (Fix of 79.7) and 80 with Upvaluation; 79.5 with RoundOff gives 80.
    ''' </summary>
    Public Function Cmn_RoundControl(ByVal Amount As Double, ByVal FractionalPartValue As FractionalPart) As Integer
        If FractionalPartValue = FractionalPart.Upvaluation Then Return Math.Ceiling(CDec(Amount))
        Return Fix(Amount + FractionalPartValue / 10)
    End Function
    ''' <summary>
    ''' Splits an amount into tax and pre-tax parts by tax class, with zei as a percentage, and
    ''' returns the tax-included price; the tax is always truncated through Cmn_RoundControl with
    ''' Omission. Results also come back through the ByRef zeigaku and zeinuki. A Zeikubun matching
    ''' none of the C_TAX_* cases returns 0 and leaves both ByRef values as they were.
    ''' </summary>
    Public Function Cmn_GetZeikomi( _
    ByVal Zeikubun As Integer, ByVal zei As Integer, ByVal Kingaku As Long, _
    ByRef zeigaku As Long, ByRef zeinuki As Long _
    ) As Long
        Dim zei_d As Double
        Dim kingaku_d As Double

        zei_d = zei
        kingaku_d = Kingaku
        Dim zeikomiprice As Long = 0
        Select Case Zeikubun
            Case C_TAX_IN  '内税　金額表示は税込み額　零れ計算
                ' Kingaku already includes tax, so the tax is Kingaku minus Kingaku/(1+zei/100).
                ' Example: 1080 at 8 gives tax 80, pre-tax 1000 and result 1080.
                zeigaku = Cmn_RoundControl(kingaku_d - (kingaku_d / ((zei_d / 100) + 1)), FractionalPart.Omission)
                zeikomiprice = Kingaku
                zeinuki = Kingaku - zeigaku
            Case C_TAX_OUT '外税 金額表示は税抜き額　零れ計算
                ' Kingaku excludes tax, so the tax is zei percent of it. Example: 1000 at 8 gives
                ' tax 80, result 1080 and pre-tax 1000.
                zeigaku = Cmn_RoundControl((zei_d / 100) * kingaku_d, FractionalPart.Omission)
                zeikomiprice = Kingaku + zeigaku
                zeinuki = Kingaku
            Case C_TAX_NONE
                zeigaku = 0
                zeikomiprice = Kingaku
                zeinuki = Kingaku
        End Select
        Return zeikomiprice
    End Function
    ''' <summary>
    ''' Builds an integer from every half-width digit in order after StrConv narrows full-width
    ''' characters, skipping all other characters; a '-' anywhere makes the result negative.
    ''' Examples: "1,234円" gives 1234, "12.5" gives 125, "1-2" gives -12 and an empty string gives
    ''' 0. More digits than Integer holds overflow.
    ''' </summary>
    Public Function Com_GetKingaku(ByVal str As String) As Integer
        Dim i As Integer
        Dim ret As Integer
        Dim sign As Integer
        Dim buf As String

        sign = 1
        ret = 0

        buf = StrConv(str, vbNarrow)
        For i = 1 To Len(buf)
            If (Mid(buf, i, 1) >= "0") And _
               (Mid(buf, i, 1) <= "9") Then
                ret = ret * 10
                ret = ret + Val(Mid(buf, i, 1))
            End If
            If Mid(buf, i, 1) = "-" Then
                sign = -1
            End If
        Next
        Return ret * sign
    End Function
    ''' <summary>
    ''' True when every character is 0 to 9; an empty string also returns True, and full-width
    ''' digits fail because they sort above "9".
    ''' </summary>
    Public Function Com_IsDigit(ByVal str As String) As Boolean
        Dim i As Integer

        For i = 1 To Len(str)
            If (Mid(str, i, 1) < "0") Or (Mid(str, i, 1) > "9") Then
                Return False
            End If
        Next
        Return True
    End Function
    '整数か小数かのみのチェック
    '-記号が先頭についた場合にもＯＫ
    Public Function Com_IsSingle(ByVal str As String) As Boolean
        ' Accepts an optional leading '-', digits and at most one '.', with cnt counting the
        ' points seen. Nothing requires a digit, so "", "-" and "." all return True, while "1.2.3"
        ' and "1e5" return False.
        Dim i As Integer
        Dim cnt As Integer

        cnt = 0

        For i = 1 To Len(str)
            If (i = 1) And (Left(str, 1) = "-") Then
                Continue For
            End If
            If (Mid(str, i, 1) < "0") Or (Mid(str, i, 1) > "9") Then
                If Mid(str, i, 1) = "." Then
                    If cnt <> 0 Then
                        Return False
                    End If
                    cnt = cnt + 1
                Else
                    Return False
                End If
            End If
        Next
        Return True
    End Function
    '--
    '整数部のみのカンマ区切りを考える
    '等間隔にカンマを入れて桁数ＯＫか

    'clmのパラメーターはカンマがない場合の桁数（カンマ不要）
    '1000 -> clm=3
    Public Function Com_CheckClm(ByVal str As String, ByVal clm As Long) As Boolean
        Dim dVal As Double
        Dim dBuf As Double
        Dim b_ON As Boolean

        b_ON = True
        dVal = 0
        If (clm >= 1) Then
            If Com_IsSingle(str) = True Then
                dVal = CDbl(str)
                If dVal < 0 Then
                    dVal = dVal * -1
                End If
                dBuf = Math.Pow(10, clm + 1)
                If (dVal < dBuf) Then
                    b_ON = False
                End If
            End If
        End If
        Return b_ON
    End Function
    ''' <summary>
    ''' Removes only half-width spaces, writing the result to buf; full-width spaces and tabs
    ''' remain.
    ''' </summary>
    Public Sub Com_CutSpace(ByRef buf As String, ByVal str As String)
        Dim i As Integer
        buf = ""
        For i = 1 To Len(str)
            If Mid(str, i, 1) <> " " Then
                buf = buf + Mid(str, i, 1)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Counts bytes in Encoding.Default, the platform's default code page; under a double-byte code
    ''' page such as Shift_JIS, "aあ" counts 3.
    ''' </summary>
    Public Function Com_strlenB(ByVal str As String) As Integer
        Return Encoding.Default.GetByteCount(str)
    End Function
    ''' <summary>
    ''' Takes at most l characters and stops before a character that would take the byte count
    ''' past l.
    ''' </summary>
    Public Function Com_LeftB(ByVal str As String, ByVal l As Integer) As String
        Dim i As Integer
        Dim len_buf As Integer
        Dim buf As String

        len_buf = 0
        buf = ""
        ' l characters never need fewer than l bytes, so l passes suffice. Example under a
        ' double-byte code page with l 4: "aあい" takes a (1 byte) and あ (3 bytes in all); い would
        ' reach 5, so the result is "aあ", one byte short rather than half a character.
        For i = 1 To l
            If i > str.Length Then
                Exit For
            End If
            If len_buf + Encoding.Default.GetByteCount(Mid(str, i, 1)) > l Then
                Exit For
            End If
            buf = buf + Mid(str, i, 1)
            len_buf = len_buf + Encoding.Default.GetByteCount(Mid(str, i, 1))
            If l = len_buf Then
                Exit For
            End If
        Next
        Return buf
    End Function
    ''' <summary>
    ''' Multiplies by 5.67 and divides by 20, that is val times 0.2835; 10 gives 2.835. No return
    ''' type is declared, so with Option Strict Off the Single comes back as Object.
    ''' </summary>
    Public Function mmtop(ByVal val As Single)
        Dim test As Single
        Dim test2 As Single
        test = val * 5.67
        test2 = test / 20
        Return test2
    End Function
    Public Function ptotwip(ByVal val As Integer) As Integer
        Return val * 20
    End Function
    Public Function isCharSingleByte(ByVal str As String) As Boolean
        ' Judges only the first character by its Encoding.Default byte count; an empty string has
        ' 0 bytes and returns False.
        If Encoding.Default.GetByteCount(Mid(str, 1, 1)) = 1 Then
            Return True
        End If
        Return False
    End Function
    '50
    '   カナデータについて
    'カナデータは 50 音順を念頭に置いて作られているが、濁音、半濁音は
    '含みません。"う"　の段に関しては、"う"　のみ、それ以外は "う"を含
    'まないこととします。したがって、次のようになります。

    '"う"の段     "う"
    'それ以外     "う"を含まない
    'この指定の仕方から、数字を先頭にした文字列は
    '"う"の段でも、それ以外でもないことになります。
    'これで足りない時には 50 音の行とは別に他の分け方ができるようにし
    '   ていただいても結構です。

    Private kana_gyou() As String = _
    {"あいうえお", "かきくけこ", "さしすせそ", "たちつてと", _
     "なにぬねの", "はひふへほ", "まみむめも", "やゐゆゑよ", _
     "らりるれろ", "わをん　　"}

    ''' <summary>
    ''' Tells whether kana starts in row gyou (0 to 9) of kana_gyou. The text is first turned into
    ''' full-width hiragana, so katakana and half-width kana match too, and only its first character
    ''' is looked up. A first character found in no row, such as a voiced kana, digit or kanji, and
    ''' an empty string both count as row 9. Example: "カトウ" becomes "かとう", so gyou 1 is True; "ガ" is
    ''' True only for 9.
    ''' </summary>
    Public Function Cmn_isTargetKanaGyou(ByVal gyou As Integer, ByVal kana As String) As Boolean
        If gyou < 0 Or gyou > 9 Then
            Return False
        End If
        Dim buf As String = StrConv(kana, VbStrConv.Wide + VbStrConv.Hiragana)
        If Len(buf) < 1 Then
            If gyou = 9 Then
                Return True
            Else
                Return False
            End If
        End If

        Dim i As Integer
        Dim j As Integer
        Dim bWarning As Boolean = False

        For j = 0 To 9
            For i = 1 To 5
                If Mid(buf, 1, 1) = Mid(kana_gyou(j), i, 1) Then
                    bWarning = True
                    If gyou = j Then
                        Return True
                    End If
                End If
            Next
        Next
        ' bWarning records that the first character was found in some row; when it was found
        ' nowhere, the character belongs to row 9.
        If (bWarning = False) And (gyou = 9) Then
            Return True
        End If
        Return False
    End Function
    '50
    '   日付関連

    '　日付構造体を初期化する
    Public Sub Cmn_ClearDateStructure(ByRef st As ST_DATE)
        st.init()
    End Sub
    '端末のシステム日付を取得する
    Public Function Cmn_GetDate(ByRef st As ST_DATE) As Boolean
        ' Fills the date and time fields from Now, then lets Cmn_GetWarekiData set week, era name,
        ' era letter and era year, and returns its result.
        st.year = DateAndTime.Year(Now)
        st.month = DateAndTime.Month(Now)
        st.day = DateAndTime.Day(Now)
        st.hour = DateAndTime.Hour(Now)
        st.minute = DateAndTime.Minute(Now)
        st.second = DateAndTime.Second(Now)

        Return Cmn_GetWarekiData(st)
    End Function
    '取得した時点でのシステム日付（年）取得
    Function Cmn_GetDateYear() As Integer
        Return DateAndTime.Year(Now)
    End Function
    Function Cmn_GetDateDay() As Integer
        Return DateAndTime.Day(Now)
    End Function
    ''' <summary>
    ''' Checks only hour 0 to 23, minute 0 to 59 and second 0 to 59; the date fields are ignored.
    ''' </summary>
    Function Cmn_isTime(ByVal st As ST_DATE) As Boolean
        If st.hour < 0 Or st.hour > 23 _
        Or st.minute < 0 Or st.minute > 59 _
        Or st.second < 0 Or st.second > 59 Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' VB evaluates And before Or, so this is (divisible by 4 and not by 100) or divisible by 400:
    ''' 1900 is False, 2000 and 2024 are True.
    ''' </summary>
    Function Cmn_isLeap(ByVal year As Integer) As Boolean
        If year Mod 4 = 0 And year Mod 100 <> 0 Or _
           year Mod 400 = 0 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Valid only for years 1901 to 2999 (1900 itself fails), months 1 to 12 and a day within that
    ''' month; the first test also keeps month inside the tables before they are indexed. Example:
    ''' 2023/2/29 is False, 2024/2/29 is True.
    ''' </summary>
    Function Cmn_isDate(ByVal st As ST_DATE) As Boolean
        Dim b As Boolean
        Dim ld As Boolean
        Dim pdays_n() As Integer
        Dim pdays_l() As Integer

        ' Index 0 is a filler so month numbers index directly; the two tables differ only in
        ' February.
        pdays_n = New Integer() {0, 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        pdays_l = New Integer() {0, 31, 29, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}

        b = False
        If st.year <= 1900 Or st.year > 2999 Or st.month <= 0 Or st.month > 12 Or st.day <= 0 Or st.day > 31 Then

        Else
            If st.year Mod 4 = 0 And st.year Mod 100 <> 0 Or st.year Mod 400 = 0 Then
                ld = True
            Else
                ld = False
            End If
            If ld = True Then
                If st.day > pdays_l(st.month) Then

                Else
                    b = True
                End If
            Else
                If st.day > pdays_n(st.month) Then

                Else
                    b = True
                End If
            End If
        End If
        Cmn_isDate = b
    End Function
    ''' <summary>
    ''' st is a copy, so moving year2, month2 and day2 into its main fields checks the second date
    ''' without touching the caller's structure.
    ''' </summary>
    Function Cmn_isDate2(ByVal st As ST_DATE) As Boolean
        st.year = st.year2
        st.month = st.month2
        st.day = st.day2
        Return Cmn_isDate(st)
    End Function

    Function Cmn_GetYearDays(ByVal year As Integer) As Integer
        Dim n As Integer
        If year Mod 4 = 0 And year Mod 100 <> 0 Or year Mod 400 = 0 Then
            n = 366
        Else
            n = 365
        End If
        Cmn_GetYearDays = n
    End Function
    ''' <summary>
    ''' Counts days from std1 to std2 with both ends included, by stepping a copy of std1 one day at
    ''' a time until it passes std2. The same date gives 1; 2024/2/28 to 2024/3/1 gives 3. Invalid
    ''' dates, or std1 after std2, give 0. The cost grows with the span.
    ''' </summary>
    Function Cmn_GetRangeDays(ByVal std1 As ST_DATE, ByVal std2 As ST_DATE) As Integer
        Dim i As Integer
        If Cmn_isDate(std1) = False Or Cmn_isDate(std2) = False Then
            Return 0
        End If
        If ymdcmp(std1, std2) > 0 Then
            Return 0
        End If

        i = 0
        Do
            Cmn_GetForeDay(std1.year, std1.month, std1.day, 1)
            i = i + 1
        Loop Until ymdcmp(std1, std2) > 0
        Return i
    End Function
    ''' <summary>
    ''' m must be 1 to 12; m 0 hits the filler and returns 0, and other values raise an index error.
    ''' Example: 2024, 2 gives 29.
    ''' </summary>
    Function Cmn_GetMonthDays(ByVal y As Integer, ByVal m As Integer) As Integer
        Dim pdays_n() As Integer
        Dim pdays_l() As Integer

        pdays_n = New Integer() {0, 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        pdays_l = New Integer() {0, 31, 29, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        If y Mod 4 = 0 And y Mod 100 <> 0 Or y Mod 400 = 0 Then
            Return pdays_l(m)
        Else
            Return pdays_n(m)
        End If
    End Function
    Function Cmn_GetMonthDays(ByVal std As ST_DATE) As Integer
        Return Cmn_GetMonthDays(std.year, std.month)
    End Function
    ''' <summary>
    ''' Orders two dates field by field and returns -1, 0 or 1; the fields are not validated, so a
    ''' value such as day 32 still compares.
    ''' </summary>
    Public Function ymdcmp(ByVal year1 As Integer, ByVal month1 As Integer, ByVal day1 As Integer, ByVal year2 As Integer, ByVal month2 As Integer, ByVal day2 As Integer) As Integer
        If (year1 = year2) And (month1 = month2) And (day1 = day2) Then
            Return 0
        End If
        If (year1 > year2) Or (year1 = year2 And month1 > month2) Or (year1 = year2 And month1 = month2 And day1 > day2) Then
            Return 1
        End If
        Return -1
    End Function
    Public Function ymdcmp(ByVal st1 As ST_DATE, ByVal st2 As ST_DATE) As Integer
        Return ymdcmp(st1.year, st1.month, st1.day, st2.year, st2.month, st2.day)
    End Function
    ''' <summary>
    ''' Same -1, 0 or 1 ordering for times of day, hour first.
    ''' </summary>
    Public Function hmscmp(ByVal hour1 As Integer, ByVal minute1 As Integer, ByVal second1 As Integer, ByVal hour2 As Integer, ByVal minute2 As Integer, ByVal second2 As Integer) As Integer
        If (hour1 = hour2) And (minute1 = minute2) And (second1 = second2) Then
            Return 0
        ElseIf (hour1 > hour2) Or (hour1 = hour2 And minute1 > minute2) Or (hour1 = hour2 And minute1 = minute2 And second1 > second2) Then
            Return 1
        End If
        Return -1
    End Function
    ''' <summary>
    ''' Compares the date first and looks at the time only when the dates are equal.
    ''' </summary>
    Public Function datecmp(ByVal d1 As ST_DATE, ByVal d2 As ST_DATE) As Integer
        Dim i As Integer
        i = ymdcmp(d1.year, d1.month, d1.day, d2.year, d2.month, d2.day)
        If i <> 0 Then
            Return i
        End If
        Return hmscmp(d1.hour, d1.minute, d1.second, d2.hour, d2.minute, d2.second)
    End Function
    ''' <summary>
    ''' iweek follows Weekday with Sunday as 1, so 1 gives 日 and 7 gives 土; the trailing 日 also
    ''' answers 8. iweek 0, as in a structure never passed through Cmn_GetWarekiData, makes Mid
    ''' raise.
    ''' </summary>
    Public Function Cmn_GetWeekSpellKanji(ByVal iweek As Integer) As String
        Return Mid("日月火水木金土日", iweek, 1)
    End Function
    ''' <summary>
    ''' Picks a zodiac character by year Mod 12, with years divisible by 12 mapping to the first
    ''' character; 2020 Mod 12 is 4, giving the fifth character 子.
    ''' </summary>
    Function Cmn_Get12SpellKanji(ByVal year As Integer) As String
        Return Mid("申酉戌亥子丑寅卯辰巳午未", (year Mod 12) + 1, 1)
    End Function
    ''' <summary>
    ''' Seconds from the first time to the second, negative when the second is earlier: 10:00:00 to
    ''' 09:59:30 gives -30. The day is not considered.
    ''' </summary>
    Function Cmn_GetPastTime(ByVal hour1 As Integer, ByVal minute1 As Integer, ByVal second1 As Integer, ByVal hour2 As Integer, ByVal minute2 As Integer, ByVal second2 As Integer) As Integer
        Dim second01 As Integer
        Dim second02 As Integer

        second01 = hour1 * 60 * 60 + minute1 * 60 + second1
        second02 = hour2 * 60 * 60 + minute2 * 60 + second2
        Cmn_GetPastTime = second02 - second01
    End Function
    ''' <summary>
    ''' Minutes between two date-times, seconds ignored, in either order, because the later one is
    ''' swapped into std2; invalid dates give -1 and equal ones 0. The count fills the rest of
    ''' std1's hour, then the rest of its day, then adds 1440 per whole day until std1 reaches
    ''' std2's date, and finally adds std2's own hours and minutes.
    ''' </summary>
    Function Cmn_GetPastTimeMinute(ByVal std1 As ST_DATE, ByVal std2 As ST_DATE) As Integer
        Dim n As Integer

        n = 0
        If Cmn_isDate(std1) = False Or Cmn_isDate(std2) = False Then
            Return -1
        End If
        n = datecmp(std1, std2)
        If n > 0 Then
            Dim buf As ST_DATE
            buf = std1
            std1 = std2
            std2 = buf
        ElseIf n = 0 Then
            Return 0
        End If

        n = 0
        ' Same hour: a plain minute difference, so 10:05 to 10:40 gives 35.
        If std1.year = std2.year And _
        std1.month = std2.month And _
        std1.day = std2.day And _
        std1.hour = std2.hour Then
            Return std2.minute - std1.minute
        End If

        ' Minutes left in std1's hour; std1 then moves to the next full hour, rolling into the
        ' next day at 24. Example: 2024/1/1 23:50 to 2024/1/2 00:10 adds 10, moves to 1/2 0:00,
        ' then the same-day branch adds 0*60+10, giving 20.
        n = n + (60 - std1.minute)
        std1.minute = 0
        std1.hour = std1.hour + 1
        If std1.hour = 24 Then
            std1.hour = 0
            Cmn_GetForeDay(std1, 1)
        End If
        If std1.year = std2.year And _
        std1.month = std2.month And _
        std1.day = std2.day Then
            Return n + (std2.hour - std1.hour) * 60 + std2.minute
        End If

        ' Minutes left in the day from std1's new hour. Example: 1/1 22:30 to 1/3 01:15 has 30 so
        ' far, hour 23 adds 60, the whole day 1/2 adds 1440 and the last day adds 75, giving 1605.
        n = n + (24 - std1.hour) * 60
        std1.hour = 0 : Cmn_GetForeDay(std1, 1)

        Do
            If std1.year = std2.year And _
            std1.month = std2.month And _
            std1.day = std2.day Then
                Return n + std2.hour * 60 + std2.minute
            End If
            n = n + 24 * 60
            Cmn_GetForeDay(std1, 1)
        Loop
    End Function

    '（年）日月日の和年月日を求める
    '1989年1月7日　1989/1/7 から平成１年１月７日を求める
    Sub Cmn_InitWarekiData()
        ' Only rewinds the entry count; stored entries stay until Cmn_SetWarekiBaseData overwrites
        ' them.
        wareki_entry = 0
    End Sub
    ''' <summary>
    ''' Whole years from st1 to st2, found by adding a year to a copy of st1 until it passes st2.
    ''' Example: 2020/3/1 to 2023/3/1 gives 3, but to 2023/2/28 gives 2. Invalid dates, or st1 on or
    ''' after st2, give 0.
    ''' </summary>
    Function Cmn_GetPastYear(ByVal st1 As ST_DATE, ByVal st2 As ST_DATE) As Integer
        Dim i As Integer
        If Cmn_isDate(st1) = False Or Cmn_isDate(st2) = False Then
            Return 0
        End If
        If ymdcmp(st1, st2) >= 0 Then
            Return 0
        End If
        i = 0
        Do
            st1.year = st1.year + 1
            If ymdcmp(st1, st2) > 0 Then
                Exit Do
            End If
            i = i + 1
        Loop
        Return i
    End Function
    ''' <summary>
    ''' Days from the earlier date to the later one in either order, 0 for the same date where
    ''' Cmn_GetRangeDays gives 1, and -1 for invalid dates. Working back from the later date, it
    ''' adds each year's day-of-year count down to the earlier year, then the difference within that
    ''' year. Example: 2023/12/30 to 2024/1/2 adds 2 for 2024, then 365 minus 364 within 2023,
    ''' giving 3.
    ''' </summary>
    Function Cmn_GetPastDays(ByVal st1 As ST_DATE, ByVal st2 As ST_DATE) As Integer
        Dim d1, d2 As ST_DATE
        Dim i, n As Integer
        Dim dd As ST_DATE

        If Cmn_isDate(st1) = False Or Cmn_isDate(st2) = False Then
            Return -1
        End If
        If ymdcmp(st1, st2) > 0 Then
            dd = st2
            st2 = st1
            st1 = dd
        End If
        d1 = st1
        d2 = st2
        n = 0
        Do
            If d2.year = d1.year Then
                i = Cmn_GetPastDaysByYMD(d1.year, d1.month, d1.day)
                n = n + (Cmn_GetPastDaysByYMD(d2.year, d2.month, d2.day) - i)
                Exit Do
            End If
            If d2.month = 12 And d2.day = 31 Then
                n = n + Cmn_GetYearDays(d2.year)
            Else
                n = n + Cmn_GetPastDaysByYMD(d2.year, d2.month, d2.day)
            End If
            d2.year = d2.year - 1
            d2.month = 12 : d2.day = 31
        Loop
        Return n
    End Function
    ''' <summary>
    ''' Appends one era start to wareki_base and advances wareki_entry, returning 0 once
    ''' WAREKI_MAXINDEX entries are stored. A 10-character date is read as year at 1 to 4, month at
    ''' 6 and 7 and day in the last two; any other length as a two-digit year (80 or more means
    ''' 19xx, else 20xx), month at 4 and 5 and the last two. Success returns True, which the Integer
    ''' return type turns into -1.
    ''' </summary>
    Function Cmn_SetWarekiBaseData(ByVal ymd As String, ByVal gengo As String, ByVal gengo2 As String) As Integer
        If wareki_entry = WAREKI_MAXINDEX Then
            Return 0
        End If

        If Len(ymd) = 10 Then
            wareki_base(wareki_entry).year = Val(Left(ymd, 4))
            wareki_base(wareki_entry).month = Val(Mid(ymd, 6, 2))
            wareki_base(wareki_entry).day = Val(Right(ymd, 2))
        Else
            If Val(Left(ymd, 2)) >= 80 Then
                wareki_base(wareki_entry).year = Val(Left(ymd, 2)) + 1900
            Else
                wareki_base(wareki_entry).year = Val(Left(ymd, 2)) + 2000
            End If
            wareki_base(wareki_entry).month = Val(Mid(ymd, 4, 2))
            wareki_base(wareki_entry).day = Val(Right(ymd, 2))
        End If

        wareki_base(wareki_entry).gengo = gengo
        wareki_base(wareki_entry).gen = gengo2
        wareki_entry = wareki_entry + 1
        Return True
    End Function
    '引数にはシーザー変換前の日付がセットされていること
    Function Cmn_GetWarekiData(ByRef st As ST_DATE) As Boolean
        ' Sets week, then finds the newest era whose start date is on or before the date; nen
        ' counts from 1 in the era's start year. Example: 2019/4/30 gives 平成 31 and 2019/5/1 gives
        ' 令和 1. A date before the first era start returns False with the era fields left as they
        ' were. The date must be real, since CDate raises otherwise.
        Dim b_ret As Boolean
        ' Only indexes 0-4 are read. Cmn_GetYMDFromString accepts the letters of indexes 0-3 (H, S,
        ' T, M).
        Dim gss() As String = {"M", "T", "S", "H", "R", 31, 30, 31, 31, 30, 31, 30, 31}
        Dim gg() As String = {"明治", "大正", "昭和", "平成", "令和", 31, 30, 31, 31, 30, 31, 30, 31}
        Dim gs() As Integer = {1868, 1912, 1926, 1989, 2019, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim gy() As Integer = {9, 7, 12, 1, 5, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim gd() As Integer = {8, 30, 25, 8, 1, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim i As Integer

        b_ret = True
        ' Weekday with Sunday first gives 1 to 7, the range Cmn_GetWeekSpellKanji reads.
        st.week = Weekday(CDate(Str(st.year) + "/" + Str(st.month) + "/" + Str(st.day)), FirstDayOfWeek.Sunday)
        For i = 4 To 0 Step -1
            If ymdcmp(st.year, st.month, st.day, gs(i), gy(i), gd(i)) >= 0 Then
                st.gengo = gg(i)
                st.gen = gss(i)
                st.nen = st.year - gs(i) + 1
                Exit For
            End If
        Next
        ' When no era matched, the For loop finishes with i one step past 0, at -1.
        If i < 0 Then
            b_ret = False
        End If
        Return b_ret
    End Function
    '--
    Function Cmn_GetSeirekiData(ByRef st As ST_DATE) As Boolean
        ' Turns gen and nen into a Gregorian year (era start year plus nen minus 1), keeping month
        ' and day, on a copy that reaches st only when valid; era letters are distinct, so at most
        ' one entry matches. The valid date then goes back through Cmn_GetWarekiData, which picks
        ' the era by full date: H 31/4/30 becomes 2019/4/30 in 平成, while H 1/1/1 becomes 1989/1/1
        ' and comes back as 昭和 64.
        Dim gss() As String = {"M", "T", "S", "H", "R", 31, 30, 31, 31, 30, 31, 30, 31}
        Dim gg() As String = {"明治", "大正", "昭和", "平成", "令和", 31, 30, 31, 31, 30, 31, 30, 31}
        Dim gs() As Integer = {1868, 1912, 1926, 1989, 2019, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim i As Integer
        Dim stWork As ST_DATE
        Dim bret As Boolean

        stWork = st
        bret = False
        For i = 4 To 0 Step -1
            If gss(i) = stWork.gen Then
                bret = True
                stWork.year = gs(i) + stWork.nen - 1
            End If
        Next
        If bret = False Then
            Return False
        End If
        If Cmn_isDate(stWork) = False Then
            Return False
        End If

        Cmn_GetWarekiData(stWork)
        st = stWork
        Return True
    End Function


    ''' <summary>
    ''' 2024 gives 24 and 1999 gives 99; years before 1900 come back unchanged.
    ''' </summary>
    Function Cmn_GetShortYear(ByVal yy As Integer) As Integer
        If yy >= 2000 Then
            Return yy - 2000
        ElseIf yy >= 1900 Then
            Return yy - 1900
        End If
        Return yy
    End Function
    ''' <summary>
    ''' Day of the year counted from 1 by summing the months before m; returns 0 for m outside 1 to
    ''' 12 or d outside 1 to 31, but does not check d against the month, so 2/31 gives 62. Example:
    ''' March 1 in a leap year gives 31+29+1 = 61.
    ''' </summary>
    Function Cmn_GetPastDaysByMD(ByVal m As Integer, ByVal d As Integer, ByVal leap As Boolean) As Integer
        Dim pdays_n() As Integer = {0, 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim pdays_l() As Integer = {0, 31, 29, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim i, n As Integer

        If m < 1 Or m > 12 Or d < 1 Or d > 31 Then
            Return 0
        End If

        n = 0
        For i = 1 To 12
            If i = m Then
                n = n + d : Exit For
            Else
                If leap Then
                    n = n + pdays_l(i)
                Else
                    n = n + pdays_n(i)
                End If
            End If
        Next
        Return n
    End Function
    Function Cmn_GetPastDaysByYMD(ByVal y As Integer, ByVal m As Integer, ByVal d As Integer) As Integer
        Return Cmn_GetPastDaysByMD(m, d, Cmn_isLeap(y))
    End Function
    ''' <summary>
    ''' Inverse of Cmn_GetPastDaysByMD that subtracts month lengths until days fits. Example: 61 in
    ''' a leap year gives March 1. Days beyond the year's length return False; 0 or negative days
    ''' return True with month 1 and that day value.
    ''' </summary>
    Function Cmn_GetMDbyPastDays(ByVal days As Integer, ByVal leap As Boolean, ByRef m As Integer, ByRef d As Integer) As Boolean
        Dim pdays_n() As Integer = {0, 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim pdays_l() As Integer = {0, 31, 29, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}

        If leap Then
            If days > 366 Then
                Return False
            End If
        Else
            If days > 365 Then
                Return False
            End If
        End If

        m = 1
        Do
            If leap Then
                If days <= pdays_l(m) Then
                    d = days
                    Exit Do
                Else
                    days = days - pdays_l(m)
                End If
            Else
                If days <= pdays_n(m) Then
                    d = days
                    Exit Do
                Else
                    days = days - pdays_n(m)
                End If
            End If
            m = m + 1
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Moves the date back n days one day at a time; n must be 0 or more, since the loop ends only
    ''' when it counts down to 0, and the input date is not validated. Example: 2024/3/1 back 1
    ''' gives 2024/2/29, and 2024/1/1 back 1 gives 2023/12/31.
    ''' </summary>
    Sub Cmn_GetBackDay(ByRef y As Integer, ByRef m As Integer, ByRef d As Integer, ByVal n As Integer)
        Dim pdays_n() As Integer = {0, 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim pdays_l() As Integer = {0, 31, 29, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}

        Do While n <> 0
            n = n - 1
            d = d - 1
            If d = 0 Then
                If m = 1 Then
                    y = y - 1
                    m = 12 : d = 31
                Else
                    m = m - 1
                    ' The year is unchanged on this path, so its leap test fits the new month.
                    If y Mod 4 = 0 And y Mod 100 <> 0 Or y Mod 400 = 0 Then
                        d = pdays_l(m)
                    Else
                        d = pdays_n(m)
                    End If
                End If
            End If
        Loop
    End Sub
    Sub Cmn_GetBackDay(ByRef std As ST_DATE, ByVal n As Integer)
        Cmn_GetBackDay(std.year, std.month, std.day, n)
    End Sub
    ''' <summary>
    ''' Moves the date forward n days one at a time, with the same rules as Cmn_GetBackDay. The
    ''' month length is taken before the step, so 2024/2/28 plus 1 gives 2/29 and 2023/12/31 plus 1
    ''' gives 2024/1/1.
    ''' </summary>
    Sub Cmn_GetForeDay(ByRef y As Integer, ByRef m As Integer, ByRef d As Integer, ByVal n As Integer)
        Dim pdays_n() As Integer = {0, 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim pdays_l() As Integer = {0, 31, 29, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim mmax As Integer

        Do While n <> 0
            n = n - 1
            If y Mod 4 = 0 And y Mod 100 <> 0 Or y Mod 400 = 0 Then
                mmax = pdays_l(m)
            Else
                mmax = pdays_n(m)
            End If
            d = d + 1
            If d > mmax Then
                If m = 12 Then
                    y = y + 1 : m = 1
                Else
                    m = m + 1
                End If
                d = 1
            End If
        Loop
    End Sub
    Sub Cmn_GetForeDay(ByRef std As ST_DATE, ByVal n As Integer)
        Cmn_GetForeDay(std.year, std.month, std.day, n)
    End Sub

    ''' <summary>
    ''' Returns either the year or the month of the following month, chosen by fyear, so a caller
    ''' needing both calls twice: 2024/12 gives 2025 or 1.
    ''' </summary>
    Function Cmn_GetNextMonth(ByVal y As Integer, ByVal m As Integer, ByVal fyear As Boolean) As Integer
        If m = 12 Then
            m = 1
            y = y + 1
        Else
            m = m + 1
        End If
        If fyear Then
            Return y
        Else
            Return m
        End If
    End Function
    Function Cmn_GetNextMonth(ByVal st As ST_DATE, ByVal fyear As Boolean) As Integer
        Return Cmn_GetNextMonth(st.year, st.month, fyear)
    End Function
    ''' <summary>
    ''' Mirror of Cmn_GetNextMonth: 2024/1 gives 2023 or 12.
    ''' </summary>
    Function Cmn_GetPrevMonth(ByVal y As Integer, ByVal m As Integer, ByVal fyear As Boolean) As Integer
        If m = 1 Then
            m = 12 : y = y - 1
        Else
            m = m - 1
        End If
        If fyear Then
            Return y
        Else
            Return m
        End If
    End Function
    Function Cmn_GetPrevMonth(ByVal st As ST_DATE, ByVal fyear As Boolean) As Integer
        Return Cmn_GetPrevMonth(st.year, st.month, fyear)
    End Function
    ''' <summary>
    ''' Shifts year and month by nmonth months in either direction, one month per pass; the day is
    ''' left as it was, so 1/31 plus 1 gives 2/31, which Cmn_isDate rejects.
    ''' </summary>
    Sub Cmn_GetSideDate(ByRef st As ST_DATE, ByVal nmonth As Integer)
        If nmonth < 0 Then
            Do
                If nmonth = 0 Then Exit Do
                If st.month = 1 Then
                    st.month = 12
                    st.year = st.year - 1
                Else
                    st.month = st.month - 1
                End If
                nmonth = nmonth + 1
            Loop
        Else
            Do
                If nmonth = 0 Then Exit Do
                If st.month = 12 Then
                    st.month = 1
                    st.year = st.year + 1
                Else
                    st.month = st.month + 1
                End If
                nmonth = nmonth - 1
            Loop
        End If
    End Sub
    ''' <summary>
    ''' Returns "" for an invalid date; otherwise refreshes week and era in the caller's st and
    ''' expands each format letter: y year in 4 digits, m/M month, d/D day, h/H hour, t/T minute,
    ''' s/S second and n/N era year, lower case unpadded and upper case in 2 digits, G era name, g
    ''' era letter, W weekday kanji. Other characters are copied, with no escape for letters.
    ''' Example: "gN.M.D(W)" for 2019/5/1 gives "R01.05.01(水)".
    ''' </summary>
    Function Cmn_GetDateString(ByVal type As String, ByRef st As ST_DATE) As String
        If Cmn_isDate(st) = False Then
            Return ""
        End If
        Cmn_GetWarekiData(st)

        Dim i As Integer
        Dim ptr As String
        Dim buf As String

        ptr = ""
        For i = 1 To Len(type)
            buf = Mid(type, i, 1)
            Select Case buf
                Case "y"
                    ptr = ptr + Format(st.year, "0000")
                Case "m"
                    ptr = ptr + Format(st.month, "0")
                Case "M"
                    ptr = ptr + Format(st.month, "00")
                Case "d"
                    ptr = ptr + Format(st.day, "0")
                Case "D"
                    ptr = ptr + Format(st.day, "00")
                Case "h"
                    ptr = ptr + Format(st.hour, "0")
                Case "H"
                    ptr = ptr + Format(st.hour, "00")
                Case "t"
                    ptr = ptr + Format(st.minute, "0")
                Case "T"
                    ptr = ptr + Format(st.minute, "00")
                Case "s"
                    ptr = ptr + Format(st.second, "0")
                Case "S"
                    ptr = ptr + Format(st.second, "00")
                Case "G"
                    ptr = ptr + st.gengo
                Case "g"
                    ptr = ptr + st.gen
                Case "n"
                    ptr = ptr + Format(st.nen, "0")
                Case "N"
                    ptr = ptr + Format(st.nen, "00")
                Case "W"
                    ptr = ptr + Cmn_GetWeekSpellKanji(st.week)
                Case Else
                    ptr = ptr + buf
            End Select
        Next
        Return ptr
    End Function
    ''' <summary>
    ''' Builds a structure with only year, month and day set; the time fields stay 0.
    ''' </summary>
    Function Cmn_GetDateString(ByVal type As String, ByVal yy As Integer, ByVal mm As Integer, ByVal dd As Integer) As String
        Dim st As ST_DATE
        st.year = yy : st.month = mm : st.day = dd
        Return Cmn_GetDateString(type, st)
    End Function
    ''' <summary>
    ''' Goes through a yyyy/MM/dd string and CDate, so an invalid date raises.
    ''' </summary>
    Function Cmn_YMDtoDATE(ByVal y As Integer, ByVal m As Integer, ByVal d As Integer) As Date
        Dim buf As String
        buf = Format(y, "0000") + "/" + Format(m, "00") + "/" + Format(d, "00")
        Return CDate(buf)
    End Function
    Function Cmn_STDATEtoDATE(ByRef st As ST_DATE) As Date
        Return Cmn_YMDtoDATE(st.year, st.month, st.day)
    End Function
    ''' <summary>
    ''' Copies date and time only and returns True in every case; week and era fields are not set.
    ''' </summary>
    Function Cmn_DATEtoSTDATE(ByRef st As ST_DATE, ByVal dt As Date) As Boolean
        st.year = dt.Year
        st.month = dt.Month
        st.day = dt.Day
        st.hour = dt.Hour
        st.minute = dt.Minute
        st.second = dt.Second
        Return True
    End Function
    '--
    '文字列から日付を取得
    Function Cmn_GetYMDHMSFromString(ByVal str As String, ByRef st As ST_DATE) As Boolean
        ' Strings under 8 characters, or whose first four characters read as a year below 1850,
        ' clear st and return True as an empty date. Otherwise text IsDate rejects returns False
        ' with st untouched; parsed values are copied and Cmn_isDate decides, so years 1850 to
        ' 1900 fill st yet return False.
        If str = "" Or Len(str) < 8 Then
            Cmn_ClearDateStructure(st)
            Return True
        End If
        If Val(Left(str, 4)) < 1850 Then
            Cmn_ClearDateStructure(st)
            Return True
        End If
        Dim dt As Date

        If Not IsDate(str) Then
            Return False
        End If
        dt = CDate(str)
        st.year = dt.Year
        st.month = dt.Month
        st.day = dt.Day
        st.hour = dt.Hour
        st.minute = dt.Minute
        st.second = dt.Second
        Return Cmn_isDate(st)
    End Function
    ''' <summary>
    ''' Unlike Cmn_GetYMDHMSFromString, this clears st first and has no short-string shortcut; a
    ''' CDate failure jumps to L0 and returns False.
    ''' </summary>
    Function Cmn_GetYMDHMSFromString2(ByVal str As String, ByRef st As ST_DATE) As Boolean
        Dim dt As Date
        Cmn_ClearDateStructure(st)
        On Error GoTo L0
        dt = CDate(str)
        st.year = dt.Year
        st.month = dt.Month
        st.day = dt.Day
        st.hour = dt.Hour
        st.minute = dt.Minute
        st.second = dt.Second
        Return Cmn_isDate(st)
L0:
        Return False
    End Function

    ''' <summary>
    ''' Parses a date typed in Gregorian or era form into st. The text is narrowed, upper-cased,
    ''' stripped of half-width spaces and its era names 明治, 大正, 昭和 and 平成 replaced by letters; then
    ''' only digits are kept, each run of other characters after a digit becoming one '.'. Example:
    ''' "平成３１年４月３０日" becomes "H" plus "31.4.30.", read as era year 31, April 30, and converted to
    ''' 2019/4/30 through Cmn_GetSeirekiData.
    ''' </summary>
    Function Cmn_GetYMDFromString(ByVal str As String, ByRef st As ST_DATE) As Boolean
        Dim s, g, buf, buf_old As String
        Dim i As Integer

        buf = ""
        s = StrConv(str, VbStrConv.Narrow)
        s = StrConv(s, VbStrConv.Uppercase)
        buf = ""
        For i = 1 To Len(s)
            If Mid(s, i, 1) <> " " Then
                buf = buf + Mid(s, i, 1)
            End If
        Next
        buf = Replace(buf, "明治", "M")
        buf = Replace(buf, "大正", "T")
        buf = Replace(buf, "昭和", "S")
        buf = Replace(buf, "平成", "H")
        If buf = "" Then
            Return False
        End If

        s = buf : buf = ""
        g = Left(s, 1)
        For i = 1 To Len(s)
            buf_old = Mid(s, i, 1)
            ' A leading era letter is skipped here; g already holds it to choose the branch below.
            If (i = 1) And ((buf_old = "H") Or _
                            (buf_old = "S") Or _
                            (buf_old = "T") Or _
                            (buf_old = "M")) Then
                Continue For
            End If
            ' Digits are kept; the first non-digit after a digit adds one '.', while further
            ' non-digits and leading ones are dropped.
            If (buf_old >= "0") And _
               (buf_old <= "9") Then
                buf = buf + buf_old
            ElseIf (Len(buf) > 0) Then

                If (Right(buf, 1) >= "0") And _
                   (Right(buf, 1) <= "9") Then
                    buf = buf + "."
                End If
            End If
        Next
        Call Cmn_ClearDateStructure(st)
        If g = "H" Or g = "S" Or _
           g = "T" Or g = "M" Then
            ' The era form needs at least two characters of digits and points to go on.
            If Len(buf) < 2 Then
                Return False
            End If
            s = buf
            Call Cmn_GetStringCSV(s, buf, 1, ".")
            ' A single 6-digit field is the compact form with two digits each for era year, month
            ' and day, as in "H310430"; otherwise the fields are era year, month and day.
            If Len(buf) = 6 Then
                st.nen = Val(Left(buf, 2))
                st.month = Val(Mid(buf, 3, 2))
                st.day = Val(Right(buf, 2))
            Else
                st.nen = Val(buf)
                Call Cmn_GetStringCSV(s, buf, 2, ".")
                st.month = Val(buf)
                Call Cmn_GetStringCSV(s, buf, 3, ".")
                st.day = Val(buf)
            End If
            st.gen = g
            Return Cmn_GetSeirekiData(st)
        Else
            s = buf
            Call Cmn_GetStringCSV(s, buf, 1, ".")
            ' A single 8-digit field is yyyymmdd, as in "20240105"; otherwise "2024/1/5" has
            ' become "2024.1.5" and splits into three fields.
            If Len(buf) = 8 Then
                st.year = Val(Left(buf, 4))
                st.month = Val(Mid(buf, 5, 2))
                st.day = Val(Right(buf, 2))
            Else
                st.year = Val(buf)
                Call Cmn_GetStringCSV(s, buf, 2, ".")
                st.month = Val(buf)
                Call Cmn_GetStringCSV(s, buf, 3, ".")
                st.day = Val(buf)
            End If
            If Cmn_isDate(st) = False Then
                Return False
            End If

            Return Cmn_GetWarekiData(st)
        End If
    End Function
    ''' <summary>
    ''' Returns field no (from 1) of a sep-separated string in buf, treating sep inside double
    ''' quotes as text and dropping one pair of enclosing quotes from fields longer than 2
    ''' characters; the return is the length of buf. Example: a,"b,c",d with no 2 gives b,c and 3.
    ''' no below 1 gives "" and 0; a string with fewer fields gives "" and the number of fields
    ''' seen.
    ''' </summary>
    Function Cmn_GetStringCSV(ByVal str As String, ByRef buf As String, ByVal no As Integer, ByVal sep As String) As Integer
        Dim j, n As Integer
        Dim s As String
        Dim b_c As Boolean

        buf = "" : n = 0
        If no < 1 Then
            Return 0
        End If
        s = ""
        n = 1
        b_c = False
        For j = 1 To Len(str)
            ' The exit comes before character j is read, leaving j on the first character of the
            ' wanted field.
            If no = n Then
                Exit For
            End If
            If Mid(str, j, 1) = """" Then
                If b_c = True Then
                    b_c = False
                Else
                    b_c = True
                End If
            End If
            If (Mid(str, j, 1) = sep) And (b_c = False) Then
                n = n + 1
            End If
        Next
        If n = no Then
            b_c = False
            While j <= Len(str)
                If Mid(str, j, 1) = """" Then
                    If b_c = True Then
                        b_c = False
                    Else
                        b_c = True
                    End If
                End If
                If (Mid(str, j, 1) = sep) And (b_c = False) Then
                    Exit While
                End If
                s = s + Mid(str, j, 1)

                j = j + 1
            End While
            If (Len(s) > 2) And _
               (Left(s, 1) = """") And _
               (Right(s, 1) = """") Then
                buf = Mid(s, 2, Len(s) - 2)
            Else
                buf = s
            End If
            n = Len(buf)
        End If
        Return n
    End Function
    ''' <summary>
    ''' Splits on sep and stores Val of each field in arg, returning the count; arg must already be
    ''' large enough or an index error is raised. Empty fields between separators become 0, but an
    ''' empty last field is dropped: "1,,3" gives 1, 0, 3 and returns 3, while "1,2," returns 2.
    ''' </summary>
    Function Cmn_GetStringCSV_INT(ByVal str As String, ByVal sep As String, ByRef arg() As Integer) As Integer
        Dim posc, posa As Integer
        Dim a As String
        posc = 0
        posa = 1
        a = ""
        While posa <= Len(str)
            If Mid(str, posa, 1) = sep Then
                arg(posc) = Val(a)
                posc = posc + 1
                a = ""
            Else
                a = a + Mid(str, posa, 1)
            End If
            posa = posa + 1
        End While
        If a <> "" Then
            arg(posc) = Val(a)
            posc = posc + 1
        End If
        Return posc
    End Function
    ''' <summary>
    ''' String form of Cmn_GetStringCSV_INT; with max above 0 it stops after storing max fields and
    ''' ignores the rest. Example: "a,b,c" with max 2 stores a and b and returns 2.
    ''' </summary>
    Public Function Cmn_GetStringCSV_STRING(ByVal str As String, ByVal sep As String, ByRef arg() As String, Optional ByVal max As Integer = 0) As Integer
        Dim posc, posa As Integer
        Dim a As String
        posc = 0
        posa = 1
        a = ""
        While posa <= Len(str)
            If Mid(str, posa, 1) = sep Then
                arg(posc) = a
                posc = posc + 1
                a = ""
                If max > 0 And max = posc Then
                    Exit While
                End If
            Else
                a = a + Mid(str, posa, 1)
            End If
            posa = posa + 1
        End While
        If a <> "" Then
            arg(posc) = a
            posc = posc + 1
        End If
        Return posc
    End Function
    ''' <summary>
    ''' Returns the text after the first "key=" up to the next comma or the end, or "" when absent.
    ''' Example: "a=1,b=2" with key b gives "2". The search is plain substring matching, so
    ''' "xb=5,b=2" with key b gives "5".
    ''' </summary>
    Function cmn_SearchKeyString(ByVal szprm As String, ByVal key As String) As String
        Dim i As Integer
        Dim buf As String

        buf = ""
        i = InStr(1, szprm, key + "=")
        If i >= 1 Then
            i = i + Len(key) + 1
            While i <= Len(szprm)
                If (Mid(szprm, i, 1) = ",") Then
                    Exit While
                End If
                buf = buf + Mid(szprm, i, 1)
                i = i + 1
            End While
        End If
        Return buf
    End Function
    Function Cmn_GetLineStrings(ByVal str As String, ByRef buf As String, ByVal size As Integer, ByVal line As Integer) As Integer
        Dim j, s As Integer
        Dim ptr As String

        buf = "" : s = 1 : j = 1
        Do
            ptr = ""
            While (s <= Len(str))
                If Mid(str, s, 1) = vbCr Then
                    s = s + 1
                    Exit While
                End If
                If Mid(str, s, 1) = vbLf Then
                    s = s + 1
                Else
                    ptr = ptr + Mid(str, s, 1)
                    s = s + 1
                    If Len(ptr) >= size Then
                        Exit While
                    End If
                End If
            End While
            If line = j Then
                buf = ptr
                Exit Do
            End If
            If s > Len(str) Then
                Exit Do
            End If
            j = j + 1
        Loop
        Return Len(buf)
    End Function

    ''' <summary>
    ''' Fills buf(0 to max-1) with successive lines, ending a line at CR (LF dropped) or after size
    ''' characters, and returns how many were stored; buf needs at least max elements. Empty text
    ''' gives 0, and a final CR adds no empty line. With bKinsoku a "。" right after a size break is
    ''' pulled onto that line, so a line can reach size+1.
    ''' </summary>
    Function Cmn_GetLineStrings(ByVal str As String, ByRef buf() As String, ByVal size As Integer, ByVal max As Integer, ByVal bKinsoku As Boolean) As Integer
        Dim i, k, s As Integer
        Dim ptr As String
        Dim b As Boolean
        Dim bEnd As Boolean

        For i = 0 To max - 1 : buf(i) = "" : Next
        s = 1 : k = 0
        bEnd = False
        Do
            ptr = ""

            b = False
            Do
                If s > Len(str) Then
                    bEnd = True
                    Exit Do
                End If
                If Mid(str, s, 1) = vbCr Then
                    s = s + 1
                    Exit Do
                ElseIf Mid(str, s, 1) = vbLf Then
                    s = s + 1
                Else
                    ptr = ptr + Mid(str, s, 1)
                    s = s + 1
                    If Len(ptr) >= size Then
                        If (bKinsoku = True) Then
                            If s <= Len(str) Then
                                If Mid(str, s, 1) = "。" Then
                                    ptr = ptr + Mid(str, s, 1)
                                    s = s + 1
                                End If
                            End If
                        End If
                        b = True
                        Exit Do
                    End If
                End If
            Loop
            ' A CR directly after a size break is consumed so the break and the line end do not
            ' make an empty line; its LF is dropped in the next pass.
            If b = True And _
               s < Len(str) Then
                If Mid(str, s, 1) = vbCr Then
                    s = s + 1
                End If
            End If
            ' At the end an unfinished non-empty line is stored; an empty remainder is not.
            If bEnd = True Then
                If ptr <> "" Then
                    buf(k) = ptr : k = k + 1
                End If
                Exit Do
            Else
                buf(k) = ptr : k = k + 1
            End If
            If k >= max Then
                Exit Do
            End If
        Loop
        Return k
    End Function
    Function Cmn_GetLineStrings(ByVal str As String, ByRef buf() As String, ByVal size As Integer, ByVal max As Integer) As Integer
        Return Cmn_GetLineStrings(str, buf, size, max, False)
    End Function
    ''' <summary>
    ''' Same wrapping as Cmn_GetLineStrings, but size counts full-width cells: a double-byte
    ''' character adds 1 to xLen, single-byte characters add 1 per pair, and xB marks an unpaired
    ''' one.
    ''' </summary>
    Function Cmn_GetLineStringsHalf(ByVal str As String, ByRef buf() As String, ByVal size As Integer, ByVal max As Integer) As Integer
        Dim i, k, s As Integer
        Dim ptr As String
        Dim b As Boolean
        Dim bEnd As Boolean
        Dim xLen As Integer
        Dim xB As Boolean

        For i = 0 To max - 1 : buf(i) = "" : Next
        s = 1 : k = 0
        bEnd = False
        Do
            ptr = ""
            b = False
            xLen = 0
            xB = False
            Do
                If s > Len(str) Then
                    bEnd = True
                    Exit Do
                End If
                If Mid(str, s, 1) = vbCr Then
                    s = s + 1
                    Exit Do
                Else
                    If Mid(str, s, 1) = vbLf Then
                        s = s + 1
                    Else
                        ' The first of each single-byte pair counts one cell; the second completes
                        ' it without counting.
                        If isCharSingleByte(Mid(str, s, 1)) = True Then
                            If xB = True Then
                                xB = False
                                ptr = ptr + Mid(str, s, 1)
                            Else
                                xB = True
                                ptr = ptr + Mid(str, s, 1)
                                xLen = xLen + 1
                            End If
                        Else
                            ptr = ptr + Mid(str, s, 1)
                            xLen = xLen + 1
                        End If
                        s = s + 1
                        If xLen >= size Then

                            ' When the limit falls on an unpaired single-byte character, the next
                            ' single-byte character (not CR or LF) joins it so the pair fills the
                            ' cell. Example with size 2: "abcde" gives "abcd" and "e", while
                            ' "abcあ" gives "abc" and "あ".
                            If xB = True And _
                               s <= Len(str) Then
                                If Mid(str, s, 1) = vbCr Or _
                                   Mid(str, s, 1) = vbLf Or _
                                   isCharSingleByte(Mid(str, s, 1)) = False Then

                                Else
                                    ptr = ptr + Mid(str, s, 1)
                                    s = s + 1
                                End If
                            End If
                            b = True
                            Exit Do
                        End If
                    End If
                End If
            Loop
            If b = True And _
               s < Len(str) Then
                If Mid(str, s, 1) = vbCr Then
                    s = s + 1
                End If
            End If
            If bEnd = True Then
                If ptr <> "" Then
                    buf(k) = ptr : k = k + 1
                End If
                Exit Do
            Else
                buf(k) = ptr : k = k + 1
            End If
            If k >= max Then
                Exit Do
            End If
        Loop
        Return k
    End Function
    ''' <summary>
    ''' Cmn_GetLineStringsHalf with one more step: after a size break, one following period, comma,
    ''' half-width sound mark, full-width closing parenthesis or closing corner bracket is moved
    ''' onto the line, so a line can run one character past size.
    ''' </summary>
    Function Cmn_GetLineStringsHalfKinsoku(ByVal str As String, ByRef buf() As String, ByVal size As Integer, ByVal max As Integer) As Integer
        Dim i, k, s As Integer
        Dim ptr As String
        Dim b As Boolean
        Dim bEnd As Boolean
        Dim xLen As Integer
        Dim xB As Boolean

        For i = 0 To max - 1 : buf(i) = "" : Next
        s = 1 : k = 0
        bEnd = False
        Do
            ptr = ""
            b = False
            xLen = 0
            xB = False
            Do
                If s > Len(str) Then
                    bEnd = True
                    Exit Do
                End If
                If Mid(str, s, 1) = vbCr Then
                    s = s + 1
                    Exit Do
                Else
                    If Mid(str, s, 1) = vbLf Then
                        s = s + 1
                    Else
                        If isCharSingleByte(Mid(str, s, 1)) = True Then
                            If xB = True Then
                                xB = False
                                ptr = ptr + Mid(str, s, 1)
                            Else
                                xB = True
                                ptr = ptr + Mid(str, s, 1)
                                xLen = xLen + 1
                            End If
                        Else
                            ptr = ptr + Mid(str, s, 1)
                            xLen = xLen + 1
                        End If
                        s = s + 1
                        If xLen >= size Then

                            If xB = True And _
                               s <= Len(str) Then
                                If Mid(str, s, 1) = vbCr Or _
                                   Mid(str, s, 1) = vbLf Or _
                                   isCharSingleByte(Mid(str, s, 1)) = False Then

                                Else
                                    ptr = ptr + Mid(str, s, 1)
                                    s = s + 1
                                End If
                            End If
                            If s <= Len(str) Then
                                '--
                                'ここで禁則処理を行う
                                If Mid(str, s, 1) = "。" Or _
                                   Mid(str, s, 1) = "｡" Or _
                                   Mid(str, s, 1) = "、" Or _
                                   Mid(str, s, 1) = "､" Or _
                                   Mid(str, s, 1) = "ﾟ" Or _
                                   Mid(str, s, 1) = "ﾞ" Or _
                                   Mid(str, s, 1) = "）" Or _
                                   Mid(str, s, 1) = "」" Then
                                    ptr = ptr + Mid(str, s, 1)
                                    s = s + 1
                                End If

                            End If
                            b = True
                            Exit Do
                        End If
                    End If
                End If
            Loop
            If b = True And _
               s < Len(str) Then
                If Mid(str, s, 1) = vbCr Then
                    s = s + 1
                End If
            End If
            If bEnd = True Then
                If ptr <> "" Then
                    buf(k) = ptr : k = k + 1
                End If
                Exit Do
            Else
                buf(k) = ptr : k = k + 1
            End If
            If k >= max Then
                Exit Do
            End If
        Loop
        Return k
    End Function


    '----    フルパスからファイル名を取り除く
    Public Function Cmn_DeleteFileNameInFullPath(ByVal str As String) As String
        Dim i As Integer

        ' Returns the text before the last backslash: "C:\app\bin" gives "C:\app". With no
        ' backslash the loop ends without a Return, so the result is Nothing.
        For i = Len(str) To 1 Step -1
            If Mid(str, i, 1) = "\" Then
                Return Left(str, i - 1)
            End If
        Next
    End Function

    '----    ファイルオープン(LINEINPUT用)
    '----    戻り値はエラーコード（-1なら失敗）
    '----    成功した場合は引数の fileno が有効になる
    Public Function Cmn_OpenLineInput(ByVal path As String, ByVal fileno As Integer) As Integer
        ' Binary mode lets Cmn_LineInput read single characters with InputString; fileno must not
        ' already be open.
        Dim errcode As Integer
        Dim errflag As Integer
        errcode = -1
        errflag = 0
        ' Errors jump to L0, which sets errflag and resumes at the statement after the failing
        ' one, so the check below sees the failure.
        On Error GoTo L0

        FileOpen(fileno, path, OpenMode.Binary)
        If errflag <> 0 Then
            Return errcode
        End If
        errcode = fileno
        Return errcode
L0:
        errflag = 1
        Resume Next
        Return errcode
    End Function
    '----    ファイル読込
    '----    戻り値は読み込んだサイズ（-1の場合は失敗）
    '----    成功した場合は第三引数に取得データが入っている
    Public Function Cmn_LineInput(ByVal fileno As Integer, ByRef szbuf As String, ByVal nlen As Integer) As Integer
        ' CR characters are never stored, a LF directly after a CR ends the line, a NUL character
        ' also ends it, and a read error, such as reading past the end, ends it through L0.
        ' retcode stays -1 until a character is stored, so an empty line and a failed read both
        ' return -1.
        Dim asc As Integer
        Dim i As Integer
        Dim d As Char
        Dim retcode As Integer
        Dim flag_crlf As Boolean
        Dim errflag As Integer

        retcode = -1 : i = 0
        errflag = 0
        On Error GoTo L0

        i = 0
        szbuf = ""
        Do
            ' On a read error L0 sets errflag and execution resumes at the next statement, so the
            ' check below returns what was read so far.
            d = InputString(fileno, 1)
            asc = Microsoft.VisualBasic.Asc(d)
            If errflag = 1 Then
                Return retcode
            End If
            If asc = 0 Then
                Return retcode
            End If
            ' Only a LF right after a CR ends the line; a lone LF is stored as text, and a lone CR
            ' is dropped.
            If asc = 10 And flag_crlf Then
                Return retcode
            End If
            If asc = 13 Then
                flag_crlf = True
            Else
                flag_crlf = False
            End If
            If flag_crlf = False Then
                i = i + 1
                szbuf = szbuf + d
                retcode = i
            End If
        Loop
L0:
        errflag = 1
        Resume Next
        Return retcode
    End Function
    '----    ファイルクローズ
    '----    エラーでも何も帰らない
    Public Sub Cmn_CloseLineInput(ByVal fileno As Integer)
        Dim errflag As Integer
        errflag = 0
        On Error GoTo L0

        FileClose(New Integer() {fileno})
        Return

L0:
        errflag = 1
        Resume Next
    End Sub
    '--
    '住所を指定の長さで２行に分割する
    Public Function Cmn_SepAddress(ByVal addr As String, ByVal size As Integer, ByRef buf() As String) As Integer
        Dim i As Integer
        Dim l As Integer
        Dim n As Integer
        Dim rev As String

        For i = 0 To 1
            buf(i) = ""
        Next
        l = Len(addr)
        If l = 0 Then
            Return 0
        End If
        If l > size * 2 Then
            buf(0) = Left(addr, l - size)
            buf(1) = Right(addr, size)
            Return 2
        End If
        If Len(addr) <= size Then
            buf(0) = addr
            Return 1
        End If
        rev = ""
        For i = l To 1 Step -1
            rev = rev + Mid(addr, i, 1)
        Next
        n = InStr(rev, "号")
        If n > 0 Then
            buf(0) = Left(addr, Len(addr) - (n - 1))
            If Len(buf(0)) <= size Then
                buf(1) = Right(addr, n - 1)
                If Len(buf(1)) > 0 Then
                    Return 2
                End If
                Return 1
            End If
            If n < Len(rev) Then
                n = InStr(n + 1, rev, "号")
                If n > 0 Then
                    buf(0) = Left(addr, Len(addr) - (n - 1))
                    If Len(buf(0)) <= size Then
                        buf(1) = Right(addr, n - 1)
                        If Len(buf(1)) > 0 Then
                            Return 2
                        End If
                        Return 1
                    End If
                End If
            End If
        End If
        n = InStr(rev, "番")
        If n > 0 Then
            buf(0) = Left(addr, Len(addr) - (n - 1))
            If Len(buf(0)) <= size Then
                buf(1) = Right(addr, n - 1)
                If Len(buf(1)) > 0 Then
                    Return 2
                End If
                Return 1
            End If
        End If
        ' 丁目 written in reverse to match the reversed text.
        n = InStr(rev, "目丁")
        If n > 0 Then
            buf(0) = Left(addr, Len(addr) - (n - 1))
            If Len(buf(0)) <= size Then
                buf(1) = Right(addr, n - 1)
                If Len(buf(1)) > 0 Then
                    Return 2
                End If
                Return 1
            End If
        End If
        n = InStr(rev, "村")
        If n > 0 Then
            buf(0) = Left(addr, Len(addr) - (n - 1))
            If Len(buf(0)) <= size Then
                buf(1) = Right(addr, n - 1)
                If Len(buf(1)) > 0 Then
                    Return 2
                End If
                Return 1
            End If
        End If
        n = InStr(rev, "町")
        If n > 0 Then
            buf(0) = Left(addr, Len(addr) - (n - 1))
            If Len(buf(0)) <= size Then
                buf(1) = Right(addr, n - 1)
                If Len(buf(1)) > 0 Then
                    Return 2
                End If
                Return 1
            End If
        End If
        n = InStr(rev, "区")
        If n > 0 Then
            buf(0) = Left(addr, Len(addr) - (n - 1))
            If Len(buf(0)) <= size Then
                buf(1) = Right(addr, n - 1)
                If Len(buf(1)) > 0 Then
                    Return 2
                End If
                Return 1
            End If
        End If
        n = InStr(rev, "市")
        If n > 0 Then
            buf(0) = Left(addr, Len(addr) - (n - 1))
            If Len(buf(0)) <= size Then
                buf(1) = Right(addr, n - 1)
                If Len(buf(1)) > 0 Then
                    Return 2
                End If
                Return 1
            End If
        End If
        buf(0) = Left(addr, size)
        buf(1) = Mid(addr, size + 1)
        Return 2
    End Function
    '--
    Sub cmn_SanitizeLine(ByRef str As String)
        ' Replaces &, <, >, double and single quotes and backslash with full-width forms and each
        ' tab with two full-width spaces, changing str in place.
        Dim buf As String

        buf = str
        buf = buf.Replace("&", "＆")
        buf = buf.Replace("<", "＜")
        buf = buf.Replace(">", "＞")
        buf = buf.Replace(ControlChars.Quote, "’")
        buf = buf.Replace("'", "’")
        buf = buf.Replace("\", "￥")
        buf = buf.Replace(vbTab, "　　")
        str = buf
    End Sub
    ''' <summary>
    ''' Same replacements as cmn_SanitizeLine plus comma to full-width comma, returned as a new
    ''' string.
    ''' </summary>
    Function cmn_SanitizeSQL(ByVal str As String) As String
        Dim buf As String

        buf = str
        buf = buf.Replace(",", "，")
        buf = buf.Replace("&", "＆")
        buf = buf.Replace("<", "＜")
        buf = buf.Replace(">", "＞")
        buf = buf.Replace(ControlChars.Quote, "’")
        buf = buf.Replace("'", "’")
        buf = buf.Replace("\", "￥")
        buf = buf.Replace(vbTab, "　　")
        Return buf
    End Function
    ''' <summary>
    ''' Reorders characters as positions 1, 4, 7 and so on, then 2, 5, 8 and so on, then 3, 6, 9 and
    ''' so on: "abcdefg" gives "adgbecf".
    ''' </summary>
    Private Function shuffle(ByVal str As String) As String
        Dim buf As String
        Dim i As Integer
        buf = ""
        For i = 1 To str.Length Step 3
            buf = buf + Mid(str, i, 1)
        Next
        For i = 2 To str.Length Step 3
            buf = buf + Mid(str, i, 1)
        Next
        For i = 3 To str.Length Step 3
            buf = buf + Mid(str, i, 1)
        Next
        Return buf
    End Function
    ''' <summary>
    ''' Writes the characters back in the same three passes, so "adgbecf" returns "abcdefg"; buf
    ''' starts as a copy of str only so Mid assignment has the right length to write into.
    ''' </summary>
    Private Function unshuffle(ByVal str As String) As String
        Dim i As Integer
        Dim j As Integer
        Dim buf As String

        buf = str
        j = 1

        For i = 1 To str.Length Step 3
            Mid(buf, i, 1) = Mid(str, j, 1)
            j = j + 1
        Next
        For i = 2 To str.Length Step 3
            Mid(buf, i, 1) = Mid(str, j, 1)
            j = j + 1
        Next
        For i = 3 To str.Length Step 3
            Mid(buf, i, 1) = Mid(str, j, 1)
            j = j + 1
        Next
        Return buf
    End Function
    '暗号化
    Function cmn_encode(ByVal str As String) As String
        ' Base64 text of the UTF-8 bytes through MyBase64str; "abc" gives "YWJj".
        Dim str64 As MyBase64str = New MyBase64str("UTF-8")
        Return str64.Encode(str)
    End Function
    '復号化
    Function cmn_decode(ByVal str As String) As String
        ' Reverses cmn_encode; text that is not Base64 makes Convert.FromBase64String raise.
        Dim str64 As MyBase64str = New MyBase64str("UTF-8")
        Return str64.Decode(str)
    End Function

    Private enc As System.Text.Encoding

    ''' <summary>
    ''' Pairs a text encoding, chosen by name in the constructor, with Base64; Encode and Decode
    ''' round-trip only under the same encoding name.
    ''' </summary>
    Class MyBase64str
        Private enc As System.Text.Encoding
        Sub New(ByVal encStr As String)
            enc = System.Text.Encoding.GetEncoding(encStr)
        End Sub
        Public Function Encode(ByVal str As String) As String
            Return Convert.ToBase64String(enc.GetBytes(str))
        End Function
        Public Function Decode(ByVal str As String) As String
            Return enc.GetString(Convert.FromBase64String(str))
        End Function
    End Class

    '暗号化
    Function cmn_encodeX(ByVal str As String) As String
        ' Protects the UTF-8 bytes with Windows DPAPI in CurrentUser scope and returns Base64;
        ' cmn_decodeX reverses it with the same entropy bytes, under the same Windows user.
        Dim userBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(str)
        '暗号化
        Dim cipherBytes As Byte() = System.Security.Cryptography.ProtectedData.Protect(userBytes, entropy, System.Security.Cryptography.DataProtectionScope.CurrentUser)
        'Base64エンコード
        Return Convert.ToBase64String(cipherBytes)
    End Function
    'System.Security.Cryptography.DPAPI を使用して
    '暗号化と復号化を行なう
    Private entropy As Byte() = New Byte() {&H0, &H0, &H0, &H0}

    '復号化
    Function cmn_decodeX(ByVal str As String) As String
        '文字列をBase64デコードする
        Dim enc As Byte() = Convert.FromBase64String(str)
        '復号化する
        Dim bytes As Byte() = System.Security.Cryptography.ProtectedData.Unprotect(enc, entropy, System.Security.Cryptography.DataProtectionScope.CurrentUser)
        'バイト型配列を文字列に変換する
        Return System.Text.Encoding.UTF8.GetString(bytes)

    End Function

    ''' <summary>
    ''' Encrypts the UTF-8 bytes with RijndaelManaged, whose defaults are a 256-bit key and 128-bit
    ''' block in CBC mode with PKCS7 padding, using a key and IV derived from password by
    ''' GenerateKeyFromPassword, and returns Base64. DecryptString with the same password reverses
    ''' it.
    ''' </summary>
    Function EncryptString(ByVal sourceString As String, ByVal password As String) As String
        'まず、パスワードから共有鍵と初期化ベクタを作成する
        Dim key As Byte(), iv As Byte()
        Dim rijndael As New System.Security.Cryptography.RijndaelManaged()
        GenerateKeyFromPassword( _
        password, rijndael.KeySize, key, rijndael.BlockSize, iv)
        rijndael.Key = key
        rijndael.IV = iv

        '文字列をバイト型配列に変換する
        Dim strBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(sourceString)

        '対称暗号化オブジェクトの作成
        Dim encryptor As System.Security.Cryptography.ICryptoTransform = _
            rijndael.CreateEncryptor()
        '暗号化する
        Dim encBytes As Byte() = encryptor.TransformFinalBlock(strBytes, 0, strBytes.Length)
        'リソースを解放する
        encryptor.Dispose()

        'Base64で文字列に変更して結果を返す
        Return System.Convert.ToBase64String(encBytes)
    End Function

    ''' <summary>
    ''' Mirror of EncryptString: derives the same key and IV from password, decodes Base64 and
    ''' decrypts. Text that is not Base64 raises a FormatException, and a different password makes
    ''' decryption raise or give wrong text.
    ''' </summary>
    Function DecryptString(ByVal sourceString As String, ByVal password As String) As String
        'まず、パスワードから共有鍵と初期化ベクタを作成する
        Dim key As Byte(), iv As Byte()
        Dim rijndael As New System.Security.Cryptography.RijndaelManaged()
        GenerateKeyFromPassword( _
            password, rijndael.KeySize, key, rijndael.BlockSize, iv)
        rijndael.Key = key
        rijndael.IV = iv

        '文字列をバイト型配列に戻す
        Dim strBytes As Byte() = System.Convert.FromBase64String(sourceString)

        '対称暗号化オブジェクトの作成
        Dim decryptor As System.Security.Cryptography.ICryptoTransform = _
            rijndael.CreateDecryptor()
        '復号する
        Dim decBytes As Byte() = decryptor.TransformFinalBlock(strBytes, 0, strBytes.Length)
        'リソースを解放する
        decryptor.Dispose()

        'バイト型配列を文字列に戻して結果を返す
        Return System.Text.Encoding.UTF8.GetString(decBytes)
    End Function

    ''' <summary>
    ''' Derives key and IV in sequence from one PBKDF2 stream: the first keySize/8 bytes become the
    ''' key and the next blockSize/8 the IV. Changing the salt, the iteration count or the order of
    ''' the two GetBytes calls makes earlier ciphertexts undecryptable.
    ''' </summary>
    Private Sub GenerateKeyFromPassword( _
        ByVal password As String, _
        ByVal keySize As Integer, _
        ByRef key As Byte(), _
        ByVal blockSize As Integer, _
        ByRef iv As Byte())
        '適当なソルトを作成する
        Dim salt As Byte() = System.Text.Encoding.UTF8.GetBytes("saltは必ず8バイト以上")

        ' Rfc2898DeriveBytes rejects salts shorter than 8 bytes.
        Dim deriveBytes As New System.Security.Cryptography.Rfc2898DeriveBytes( _
            password, salt)
        deriveBytes.IterationCount = 1000

        key = deriveBytes.GetBytes(keySize \ 8)
        iv = deriveBytes.GetBytes(blockSize \ 8)
    End Sub

    ''' <summary>
    ''' Lookup string for the ID code: a number n is written as its character at position n+1, and
    ''' GetUserIDTableIndex maps a character back to n.
    ''' </summary>
    Public Const szIDTimeTable As String = "xswqazrfvcdetgbnhyujmkiolpMIYUNAR"
    ''' <summary>
    ''' Builds a 17-character code from the current time: four table characters for year minus 2000
    ''' Mod 24, month, day and hour, the minute's two digits swapped, "-", seven shuffled digits
    ''' from day of year and minutes of the day, "-", and the two digits of year Mod 24 swapped.
    ''' CheckUserIDCode reads the same layout.
    ''' </summary>
    Function GetUserIDCode() As String
        Dim st As ST_DATE
        Dim buf As String

        Call Cmn_GetDate(st)
        Dim s As Integer

        s = st.year - 2000
        buf = st.minute.ToString("00")

        Dim test As String = ""
        test = Mid(szIDTimeTable, 1 + (s Mod 24), 1) _
            & Mid(szIDTimeTable, 1 + (st.month), 1) _
            & Mid(szIDTimeTable, 1 + (st.day), 1) _
            & Mid(szIDTimeTable, 1 + (st.hour), 1) _
            & Mid(buf, 2, 1) _
            & Mid(buf, 1, 1) _
            & "-"
        Dim l As Integer
        Dim k As Integer

        ' Day of year always uses the leap-year table, matching the leap flag CheckUserIDCode
        ' passes to Cmn_GetMDbyPastDays.
        l = Cmn_GetPastDaysByMD(st.month, st.day, True)
        k = st.hour * 60 + st.minute

        ' buf holds 9 digits: day of year (3), minutes of the day (4) and year Mod 24 (2). Example
        ' for 2024/1/5 13:07: 005, 0787 and 00 give "005078700", emitted as "7005708-00" after the
        ' "70-" minute part.
        buf = l.ToString("000") + k.ToString("0000") + (s Mod 24).ToString("00")

        Return test + Mid(buf, 5, 1) _
                    + Mid(buf, 1, 1) _
                    + Mid(buf, 4, 1) _
                    + Mid(buf, 3, 1) _
                    + Mid(buf, 7, 1) _
                    + Mid(buf, 2, 1) _
                    + Mid(buf, 6, 1) _
                    + "-" _
                    + Mid(buf, 9, 1) _
                    + Mid(buf, 8, 1)
    End Function

    ''' <summary>
    ''' 0-based position in szIDTimeTable, or -1 when the character is not in it.
    ''' </summary>
    Function GetUserIDTableIndex(ByVal ch As Char) As Integer
        Return szIDTimeTable.IndexOf(ch)
    End Function
    ''' <summary>
    ''' Accepts a 17-character code from GetUserIDCode and rejects Nothing, a wrong length,
    ''' characters 5 to 15 all "0", or no "-" anywhere. The four table characters give stcode's year
    ''' Mod 24, month, day and hour; the shuffled digits give stcheck's date, hour, minute and year
    ''' Mod 24. The result rests on ymdcmp, which compares year, month and day only.
    ''' </summary>
    Function CheckUserIDCode(ByVal buf As String) As Boolean
        Dim i As Integer
        Dim stcode As ST_DATE
        Dim stcheck As ST_DATE
        Dim str As String
        Dim n As Integer

        If IsNothing(buf) Then
            Return False
        End If
        If buf.Length <> 17 Then
            Return False
        End If

        Dim bZero As Boolean = True
        Dim bMinus As Boolean = True
        For i = 5 To 15
            If Mid(buf, i, 1) <> "0" Then
                bZero = False : Exit For
            End If
        Next
        For i = 1 To 17
            If Mid(buf, i, 1) = "-" Then
                bMinus = False : Exit For
            End If
        Next
        If bZero = True Or bMinus = True Then
            Return False
        End If

        stcode.year = GetUserIDTableIndex(Mid(buf, 1, 1))
        If stcode.year < 0 Then
            Return False
        End If
        stcode.month = GetUserIDTableIndex(Mid(buf, 2, 1))
        If stcode.month < 0 Then
            Return False
        End If
        stcode.day = GetUserIDTableIndex(Mid(buf, 3, 1))
        If stcode.day < 0 Then
            Return False
        End If
        stcode.hour = GetUserIDTableIndex(Mid(buf, 4, 1))
        If stcode.hour < 0 Then
            Return False
        End If


        ' Characters 6 and 5 hold the minute's tens and units, the reverse of the order
        ' GetUserIDCode wrote them in.
        str = Mid(buf, 6, 1) + Mid(buf, 5, 1)
        stcode.minute = cmn_CInt(str)

        ' Characters 9, 13 and 11 hold the day-of-year digits in order; for the 2024/1/5 example
        ' they give 005, that is January 5.
        str = Mid(buf, 9, 1) + Mid(buf, 13, 1) + Mid(buf, 11, 1)
        n = cmn_CInt(str)
        Cmn_GetMDbyPastDays(n, True, stcheck.month, stcheck.day)

        ' Characters 10, 8, 14 and 12 rebuild minutes of the day, split into hour and minute
        ' below: 0787 gives 13:07.
        str = Mid(buf, 10, 1) + Mid(buf, 8, 1) + Mid(buf, 14, 1) + Mid(buf, 12, 1)
        n = cmn_CInt(str)

        stcheck.hour = n \ 60
        stcheck.minute = n Mod 60

        ' Characters 17 and 16 give year Mod 24, compared with stcode.year from the first table
        ' character.
        str = Mid(buf, 17, 1) + Mid(buf, 16, 1)
        stcheck.year = cmn_CInt(str)

        If ymdcmp(stcode, stcheck) = 0 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Four random bytes from RNGCryptoServiceProvider become an Int32; Mod 10000 leaves -9999 to
    ''' 9999, so Math.Abs cannot overflow and the result is 0 to 9999.
    ''' </summary>
    Function getRand() As Long
        Dim seed As Byte() = New Byte(4 - 1) {}
        Dim rndgen As New System.Security.Cryptography.RNGCryptoServiceProvider()
        rndgen.GetBytes(seed)
        Return Math.Abs(BitConverter.ToInt32(seed, 0) Mod 10000)
    End Function

    ''' <summary>
    ''' Appends "HH:MM:SS text" to log\yyyymmdd.log under the parent folder of the executable's
    ''' directory: an assembly in C:\app\bin writes to C:\app\log. The folder is not created here,
    ''' and if opening fails the message is dropped. File number 1 is fixed, so a file already open
    ''' as number 1 makes the open fail.
    ''' </summary>
    Sub cmn_log(ByVal str As String)
        Dim fn As String
        Dim errflag As Integer
        Dim r As ST_DATE = Nothing

        Call Cmn_GetDate(r)
        fn = Cmn_DeleteFileNameInFullPath(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location))
        fn = fn + "\log\" + Format(r.year, "0000") + Format(r.month, "00") + Format(r.day, "00") + ".log"

        errflag = 0
        ' L0 sets errflag and resumes after the failing statement, so the check after FileOpen can
        ' skip writing.
        On Error GoTo L0
        FileOpen(1, fn, OpenMode.Append)
        If errflag <> 0 Then

            Exit Sub
        End If
        PrintLine(1, Format(r.hour, "00") + ":" + Format(r.minute, "00") + ":" + Format(r.second, "00") + " " + str)
        FileClose(1)
        Exit Sub
L0:
        errflag = 1
        Resume Next
    End Sub

    Public Declare Function MessageBeep Lib "user32" Alias "MessageBeep" (ByVal wType As Integer) As Integer
    Public Const C_SOUND_PONNE = 0
    Public Const SND_ASYNC = 1
    Public Const SND_LOOP = 8
    Public Const SND_NODEFAULT = 2
    Public Const MB_ICONEXCLAMATION As Long = 48

    ''' <summary>
    ''' ANSI entry point: strings pass in the system code page, and lpReturnedString needs capacity
    ''' for at least nSize characters.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' uFlags takes the SND_* values above; SND_ASYNC returns before playback ends.
    ''' </summary>
    Declare Function sndPlaySound Lib "winmm.dll" Alias "sndPlaySoundA" (ByVal lpszSoundName As String, ByVal uFlags As Integer) As Integer
    '初期化ファイル関連
    Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Declare Function ExitWindowsEx Lib "user32" Alias "ExitWindowsEx" (ByVal uFlags As Integer, ByVal dwReserved As Integer) As Integer                                     'Windows終了
    ''' <summary>
    ''' Wraps Thread.Sleep; the Long is narrowed with CInt, so values beyond the Integer range raise
    ''' an overflow.
    ''' </summary>
    Sub Sleep(ByVal dwMilliseconds As Long)                                   '時間指定で止める
        System.Threading.Thread.Sleep(CInt(dwMilliseconds))
    End Sub
    Declare Function GetAsyncKeyState Lib "user32" (ByVal nVirtKey As Integer) As Integer
    '税区分
    Public Const C_TAX_OUT As Integer = 0   '外税
    ''' <summary>
    ''' Tax classes read by Cmn_GetZeikomi: 0 tax-exclusive, 1 tax-inclusive, 2 untaxed.
    ''' </summary>
    Public Const C_TAX_IN As Integer = 1   '内税
    Public Const C_TAX_NONE As Integer = 2   '非課税
End Module
