' Converts dates between Gregorian and Japanese era text, and formats or parses numbers and dates
' with an en-US DateTimeFormatInfo fixed to the Gregorian calendar. GetFormatData must run before
' most era work. It loads the era master, ordered by c_skey (an 8-digit yyyyMMdd era start), into
' mTable and into the parallel lists FormatDataJPI ({c_key, c_skey}) and FormatDataJPS ({c_data,
' c_wk}). Era lookups take the last row whose c_skey is at or below a yyyyMMdd number and count
' the era year as the difference in years plus one. TryDateParseJP goes the other way by stripping
' an era name and adding its year to the era start. The focus handlers turn typed text into
' numeric DB text or display text, but they read formats and era lists through AppGlobal.Format
' rather than through the instance they are called on.
Imports System.Web.Script.Serialization
''' <summary>
''' 書式整形にかかわる機能の提供
''' </summary>
''' <remarks></remarks>
Public Class FormatValue

#Region " 定数 "

    ''' <summary>
    ''' 和暦日付表示書式(yyyy年M月d日 に対応する日本暦の書式)
    ''' </summary>
    ''' <remarks></remarks>
    Public Const JPDATE_NORMAL As String = "gy年M月d日"

    ''' <summary>
    ''' 和暦日付表示書式(yyyy/M/d に対応する日本暦の書式)
    ''' </summary>
    ''' <remarks></remarks>
    Public Const JPDATE_SLASH As String = "gy/M/d"

    ''' <summary>
    ''' 西暦日付書式(/ 区切り)
    ''' </summary>
    ''' <remarks></remarks>
    Public Const GGDATE_SLASH As String = "yyyy/MM/dd"

    ''' <summary>
    ''' 西暦日付書式(空白なし)
    ''' </summary>
    ''' <remarks></remarks>
    Public Const GGDATE_NUMBER As String = "yyyyMMdd"

    ''' <summary>
    ''' 時刻書式(: 区切り)
    ''' </summary>
    ''' <remarks></remarks>
    Public Const TIME_COLON As String = "HH:mm:ss"

    ''' <summary>
    ''' 時刻書式(空白なし)
    ''' </summary>
    ''' <remarks></remarks>
    Public Const TIME_NUMBER As String = "HHmmss"

    ''' <summary>
    ''' 時分書式(: 区切り)
    ''' </summary>
    ''' <remarks></remarks>
    Public Const TIMES_COLON As String = "HH:mm"

    ''' <summary>
    ''' 時分書式(空白なし)
    ''' </summary>
    ''' <remarks></remarks>
    Public Const TIMES_NUMBER As String = "HHmm"

#End Region

#Region " 構造体 "

    ''' <summary>
    ''' 和暦関連情報
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure EraInfo

        ''' <summary>
        ''' インデックス
        ''' </summary>
        ''' <remarks></remarks>
        Private m_No As String

        ''' <summary>
        ''' 和暦基準年月日
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Year As String

        ''' <summary>
        ''' 和暦名
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Era As String

        ''' <summary>
        ''' 和暦アルファベット名
        ''' </summary>
        ''' <remarks></remarks>
        Private m_Era_a As String

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="pNo">インデックス</param>
        ''' <param name="pYear">和暦基準年月日</param>
        ''' <param name="pEra">和暦名</param>
        ''' <param name="pEra_a">和暦アルファベット名</param>
        ''' <remarks></remarks>
        Public Sub New(pNo As String, pYear As String, pEra As String, pEra_a As String)
            ' Assigns through the properties; GetEraList builds its values with an object
            ' initializer instead of this constructor.
            no = pNo
            year = pYear
            era = pEra
            era_a = pEra_a
        End Sub

        ''' <summary>
        ''' インデックス
        ''' </summary>
        ''' <remarks></remarks>
        Public Property no() As String
            Get
                Return m_No
            End Get
            Set(ByVal value As String)
                m_No = value
            End Set
        End Property

        ''' <summary>
        ''' 和暦基準年月日
        ''' </summary>
        ''' <remarks></remarks>
        Public Property year() As String
            Get
                Return m_Year
            End Get
            Set(ByVal value As String)
                m_Year = value
            End Set
        End Property

        ''' <summary>
        ''' 和暦名
        ''' </summary>
        ''' <remarks></remarks>
        Public Property era() As String
            Get
                Return m_Era
            End Get
            Set(ByVal value As String)
                m_Era = value
            End Set
        End Property

        ''' <summary>
        ''' 和暦アルファベット名
        ''' </summary>
        ''' <remarks></remarks>
        Public Property era_a() As String
            Get
                Return m_Era_a
            End Get
            Set(ByVal value As String)
                m_Era_a = value
            End Set
        End Property

    End Structure

#End Region

#Region " フィールド "

    ''' <summary>
    ''' 西暦出力形式
    ''' </summary>
    ''' <remarks></remarks>
    Public FormatGG As Globalization.DateTimeFormatInfo

    ''' <summary>
    ''' 和暦表示関連
    ''' </summary>
    ''' <remarks></remarks>
    Public FormatDataJPI As ArrayList
    ''' <summary>
    ''' FormatDataJPS shares its index with FormatDataJPI: entry i of JPI is {c_key, c_skey} and
    ''' entry i of JPS is {c_data, c_wk} of the same master row. ToJP and the lost-focus handler
    ''' read both lists at the same index, so the two must always be filled and cleared together.
    ''' </summary>
    Public FormatDataJPS As ArrayList

    ''' <summary>
    ''' 和暦関連情報
    ''' </summary>
    ''' <remarks></remarks>
    Private mTable As DataTable

#End Region

#Region " コンストラクタ "

    ''' <summary>
    ''' クラス new 時に行う処理を記述する。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' The en-US culture with user overrides off (False) fixes the separators and names
        ' whatever the machine's settings; its DateSeparator is "/", the separator IntDateSprit
        ' and the focus handlers insert.
        Dim objGG As New Globalization.CultureInfo("en-US", False)
        FormatGG = objGG.DateTimeFormat
        ' Setting the calendar explicitly keeps parsing and formatting through FormatGG on the
        ' Gregorian calendar, so era handling is left to this class's own era code.
        FormatGG.Calendar = New Globalization.GregorianCalendar()
        ' The lists start empty so the focus handlers and ToJP loop zero times, rather than fail,
        ' until GetFormatData fills them.
        FormatDataJPI = New ArrayList
        FormatDataJPS = New ArrayList
    End Sub

#End Region

#Region " メソッド "

    '==============================================================================
    ' 1. パブリック・メソッド群
    '==============================================================================

    ''' <summary>
    ''' 作業日付入力項目にフォーカスがきたときの処理
    ''' </summary>
    ''' <param name="strInput">入力値</param>
    ''' <returns>和暦文字列(DB用)</returns>
    ''' <remarks></remarks>
    Public Function ActionDateControlGotFocus(ByRef strInput As String) As String

        ' Nothing and empty input are returned as given, and so is any text TryParseDate cannot
        ' read.
        If strInput Is Nothing Then Return strInput
        If strInput.Length < 1 Then Return strInput

        Dim strResults As String = strInput
        Dim strText As String = strInput
        Dim datResults As DateTime = DateTime.MinValue

        If Not AppGlobal.Format.TryParseDate(strText, datResults) Then Return strResults

        ' The last character picks how much to keep: a trailing 年 keeps era and year, 月 adds the
        ' month, and anything else keeps the full date. For 1995-03-15 in an era whose c_skey is
        ' 19890108, "gyyMMdd" becomes "yyyyMMdd", then "19950315", then era name + "07" + "0315".
        ' NUMBER then swaps the era name for its c_key, giving c_key followed by "070315".
        Select Case strText.Chars(strText.Length - 1)
            Case "年"c
                strResults = AppGlobal.Format.ToJP(datResults, "gyy", EraNameTextKind.NUMBER)
            Case "月"c
                strResults = AppGlobal.Format.ToJP(datResults, "gyyMM", EraNameTextKind.NUMBER)
            Case Else
                strResults = AppGlobal.Format.ToJP(datResults, "gyyMMdd", EraNameTextKind.NUMBER)
        End Select

        Return strResults

    End Function

    ''' <summary>
    ''' 作業日付入力項目からフォーカスを失ったときの処理
    ''' </summary>
    ''' <param name="strInput">入力値</param>
    ''' <returns>和暦文字列(表示用)</returns>
    ''' <remarks></remarks>
    Public Function ActionDateControlLostFocus(ByRef strInput As String) As String

        ' Nothing and empty input come back unchanged.
        If strInput Is Nothing Then Return strInput
        If strInput.Length < 1 Then Return strInput

        Dim strInputControl As String = strInput
        Dim blnResults As Boolean
        Dim strResults As String = strInput

        blnResults = False

        ' Each era row, in c_skey order, is tried with up to five prefixes in turn. The first
        ' attempt that yields a date ends the method with that display text.
        For idxLoop As Integer = 0 To AppGlobal.Format.FormatDataJPI.Count - 1

            Dim intSource As Integer() = CType(AppGlobal.Format.FormatDataJPI(idxLoop), Integer())
            Dim strSource As String() = CType(AppGlobal.Format.FormatDataJPS(idxLoop), String())
            ' actionControlToDateText returns False at once when the input does not start with the
            ' given prefix, so each attempt only succeeds for its own spelling of the era.
            Dim strTextJP As String = String.Empty

            'e.g. 明治44年
            blnResults = actionControlToDateText(strInputControl, strSource(0), strSource(0), strTextJP)
            'e.g. 明44年
            If Not blnResults Then
                If strSource(0).Length > 1 Then
                    ' strSource(0)(0) is a Char; passing it to the ByRef String parameter makes a
                    ' one-character string.
                    blnResults = actionControlToDateText(strInputControl, strSource(0)(0), strSource(0), strTextJP)
                End If
            End If
            'e.g. Ｍ44年
            If Not blnResults Then
                blnResults = actionControlToDateText(strInputControl, strSource(1).ToUpper, strSource(0), strTextJP)
            End If
            'e.g. m44年
            If Not blnResults Then
                blnResults = actionControlToDateText(strInputControl, strSource(1).ToLower, strSource(0), strTextJP)
            End If
            If Not blnResults Then
                ' The last attempt uses the row's c_key number as the prefix, the form
                ' ActionDateControlGotFocus produces. For example, c_key followed by "070315"
                ' leaves six digits and is turned back into a full display date.
                blnResults = actionControlToDateText(strInputControl, intSource(0).ToString, strSource(0), strTextJP)
            End If

            If blnResults Then
                Return strTextJP
            End If

        Next

        ' When no prefix matched, this falls back to general date parsing (Gregorian text, or era
        ' text via TryDateParseJP). The result is reformatted as display text, chosen by the last
        ' character as in the got-focus handler.
        If Not blnResults Then

            Dim datResults As DateTime = DateTime.MinValue

            ' 32年2月2日形式の和暦表示→和暦表示(gy年M月d日)に変換
            If AppGlobal.Format.TryParseDate(strInputControl, datResults) Then
                Select Case strInputControl.Chars(strInputControl.Length - 1)
                    Case "年"c
                        strResults = AppGlobal.Format.ToJP(datResults, "gy年", EraNameTextKind.NORMAL)
                    Case "月"c
                        strResults = AppGlobal.Format.ToJP(datResults, "gy年M月", EraNameTextKind.NORMAL)
                    Case Else
                        strResults = AppGlobal.Format.ToJP(datResults, JPDATE_NORMAL, EraNameTextKind.NORMAL)
                End Select
                blnResults = True
            End If

        End If

        ' 西暦日付は西暦年が1868年より後のときに和暦変換する
        If Not blnResults And (strInputControl.Length = 4 Or strInputControl.Length = 6 Or strInputControl.Length = 8) Then

            ' Only bare input of 4, 6 or 8 characters gets here, read as yyyy, yyyyMM or yyyyMMdd.
            ' "19950315" is rebuilt as "1995/03/15" with format gy年M月d日; "199503" gets day "01"
            ' and a format that stops at the month.
            Dim intGG As Integer = Integer.MinValue

            ' 19280102 形式をチェック
            If AppGlobal.Format.TryParseInteger(strInputControl, intGG) Then
                Dim intCheckNengo As Integer = Integer.MinValue
                ' The first four digits must be greater than 1868; otherwise the input is returned
                ' unchanged.
                If AppGlobal.Format.TryParseInteger(strInputControl.Substring(0, 4), intCheckNengo) AndAlso 1868 < intCheckNengo Then

                    ' 西暦日付を整形
                    Dim strGG As String = AppGlobal.Format.FormatGG.DateSeparator
                    Dim strGGDate As String = Nothing
                    Dim strGGFormat As String = Nothing

                    Select Case strInputControl.Length
                        Case 4
                            strGGDate = strInputControl.Substring(0, 4) & strGG & "01" & strGG & "01"
                            strGGFormat = "gy年"
                        Case 6
                            strGGDate = strInputControl.Substring(0, 4) & strGG & strInputControl.Substring(4, 2) & strGG & "01"
                            strGGFormat = "gy年M月"
                        Case 8
                            strGGDate = strInputControl.Substring(0, 4) & strGG & strInputControl.Substring(4, 2) & strGG & strInputControl.Substring(6, 2)
                            strGGFormat = JPDATE_NORMAL
                    End Select

                    ' ToJP returns the input string itself when it cannot parse it, so an
                    ' unchanged result is taken as failure and the original input is kept.
                    Dim strJP As String = AppGlobal.Format.ToJP(strGGDate, strGGFormat)
                    blnResults = Not strJP = strGGDate

                    If blnResults Then
                        strResults = strJP
                    End If

                End If
            End If

        End If

        ' Falls through to the original text when every attempt fails.
        Return strResults

    End Function

    ''' <summary>
    ''' 出力形式を変更して日付に変換する。
    ''' </summary>
    ''' <param name="strDate">日付を蓄積しているデータ</param>
    ''' <param name="strFormatFrom">変換前の書式</param>
    ''' <param name="strFormatTo">変換後の書式</param>
    ''' <returns>変換後の日付を蓄積したデータ</returns>
    ''' <remarks></remarks>
    Public Function Convert(ByRef strDate As String, ByRef strFormatFrom As String, ByRef strFormatTo As String) As String
        ' The input must match strFormatFrom exactly under FormatGG; any mismatch or Nothing input
        ' yields String.Empty instead of an exception.
        Dim strResults As String
        Try
            strResults = DateTime.ParseExact(strDate, strFormatFrom, FormatGG).ToString(strFormatTo, FormatGG)
        Catch ex As Exception
            strResults = String.Empty
        End Try
        Return strResults
    End Function

    ''' <summary>
    ''' データベースより書式制定に関する情報を取得する。
    ''' </summary>
    ''' <param name="dbOperate">Databaseインスタンス</param>
    ''' <remarks></remarks>
    Public Sub GetFormatData(ByRef dbOperate As Database)

        ' Needs a created Database connection; both checks throw ExceptionCommon before any query
        ' runs.
        If dbOperate Is Nothing Then
            Throw New ExceptionCommon("データベース接続用クラスが準備されていません。")
        ElseIf Not dbOperate.IsCreated() Then
            Throw New ExceptionCommon("データベース接続が行われていません。")
        End If

        Dim objResults As MessageDialogErrorException = Nothing

        Dim intNo As Integer
        Dim strDataJPS As String
        Dim intDataJPI As Integer
        Dim strDataJPW As String
        Dim arrDataJPI As New ArrayList
        Dim arrDataJPS As New ArrayList
        Dim strSql As String

        ' The ascending c_skey order is what the era lookups rely on: they take the last row at or
        ' below a date as the era in force, and ToJP and the lost-focus handler scan eras from the
        ' oldest.
        strSql = "SELECT * FROM [和暦マスタ] ORDER BY [c_skey] ASC;"
        Dim dtblDataSet As DataTable = Nothing
        Try

            dtblDataSet = dbOperate.GetDataTable(strSql)
            ' mTable is set before the rows are read, so GetEra, FormatToJP, TryDateParseJP and
            ' the other lookups see this table even when a later row fails.
            mTable = dtblDataSet
            For idxLoop As Integer = 0 To dtblDataSet.Rows.Count - 1

                ' Rows whose c_key or c_skey is not an integer are left out of the lists but
                ' remain in mTable.
                If TryParseInteger(getString(dtblDataSet.Rows(idxLoop)("c_key")), intNo) AndAlso _
                    TryParseInteger(getString(dtblDataSet.Rows(idxLoop)("c_skey")), intDataJPI) Then

                    strDataJPS = getString(dtblDataSet.Rows(idxLoop)("c_data"))
                    strDataJPW = getString(dtblDataSet.Rows(idxLoop)("c_wk"))
                    arrDataJPI.Add(New Integer() {intNo, intDataJPI})
                    arrDataJPS.Add(New String() {strDataJPS, strDataJPW})

                End If

            Next

        Catch ex As MessageDialogErrorException
            ' MessageDialogErrorException is kept as is, and any other failure is wrapped in
            ' ExceptionDbSelect. Either is thrown only after the cleanup below.
            objResults = ex
        Catch ex As Exception
            objResults = New ExceptionDbSelect(ex.Message, ex)
        End Try

        If dtblDataSet IsNot Nothing Then
            dtblDataSet.Dispose()
            dtblDataSet = Nothing
        End If

        ' On failure the staging lists are emptied and the existing FormatDataJPI and
        ' FormatDataJPS are left untouched.
        If objResults IsNot Nothing Then
            arrDataJPI.Clear()
            arrDataJPS.Clear()
            Throw objResults
        End If

        ' The lists are replaced only when more than one valid row was read; with zero or one row
        ' the previous contents stay.
        If 1 < arrDataJPI.Count Then

            If FormatDataJPI IsNot Nothing Then
                FormatDataJPI.Clear()
                FormatDataJPS.Clear()
            Else
                FormatDataJPI = New ArrayList
                FormatDataJPS = New ArrayList
            End If

            ' The same index is added to both lists in one step, which keeps them parallel.
            For idxLoop As Integer = 0 To arrDataJPI.Count - 1
                FormatDataJPI.Add(CType(arrDataJPI(idxLoop), Integer()))
                FormatDataJPS.Add(CType(arrDataJPS(idxLoop), String()))
            Next

        End If

        arrDataJPI.Clear()
        arrDataJPS.Clear()

    End Sub

    ''' <summary>
    ''' 西暦数字(8 桁)から西暦日付(数値だけ - / ．区切りは発生しない場合の処理も行う)を返す。
    ''' </summary>
    ''' <param name="intDate">西暦(8桁)</param>
    ''' <returns>西暦日付(数値だけ - / ．区切りは発生しない場合の処理も行う)を表示する文字列</returns>
    ''' <remarks></remarks>
    Public Function IntDateSprit(ByRef intDate As Integer) As String
        ' Splits by integer division: 19950315 gives year 1995, month 3 and day 15, output
        ' "1995/03/15" with FormatGG's separator. Negative input yields String.Empty; no range
        ' check is made, so 0 gives "0/00/00".
        If intDate < 0 Then Return String.Empty
        Dim intY As Integer = intDate \ 10000
        Dim intM As Integer = (intDate Mod 10000) \ 100
        Dim intD As Integer = intDate Mod 100
        Return intY.ToString() & Me.FormatGG.DateSeparator & intM.ToString().PadLeft(2, "0"c) & Me.FormatGG.DateSeparator & intD.ToString().PadLeft(2, "0"c)
    End Function

    ''' <summary>
    ''' 日付（数値だけ - / ．区切りは発生しない場合の処理も行う）の表示文字列を元に、日付らしい文字列を切り出す。
    ''' </summary>
    ''' <param name="strDate">日付（数値だけ - / ．区切りは発生しない場合の処理も行う）の表示文字列</param>
    ''' <returns>日付らしい文字列</returns>
    ''' <remarks></remarks>
    Public Function IntDateSprit(ByRef strDate As String) As String
        ' Fewer than five characters yields String.Empty. The last four characters are month and
        ' day and everything before them is the year, so "19950315" gives "1995/03/15" and "12345"
        ' gives "1/23/45". No digit check is made; TryDateParseJP uses this on c_skey.
        If String.IsNullOrEmpty(strDate) Then
            Return String.Empty
        End If
        If strDate.Length < 5 Then
            Return String.Empty
        End If
        Dim strY As String = strDate.Substring(0, strDate.Length - 4)
        Dim strM As String = strDate.Substring(strY.Length, 2)
        Dim strD As String = strDate.Substring(strY.Length + strM.Length, 2)
        Return strY & Me.FormatGG.DateSeparator & strM & Me.FormatGG.DateSeparator & strD
    End Function

    ''' <summary>
    ''' 日付を解析する。
    ''' </summary>
    ''' <param name="strDate">日付を蓄積している文字列</param>
    ''' <returns>日付オブジェクト</returns>
    ''' <remarks></remarks>
    Public Function ParseDate(ByRef strDate As String) As DateTime
        ' Gregorian text is tried first with FormatGG. Nothing is rejected at once, and any other
        ' parse failure falls through to the era parser.
        Try
            Return DateTime.Parse(strDate, FormatGG)
        Catch ex As Exception
            ' 指定された値が null の場合はエラー
            If TypeOf ex Is ArgumentNullException Then
                Throw New ExceptionCommon("指定された値は日付として使用できません。", ex)
            End If
        End Try
        Try
            ' Exceptions from TryDateParseJP are wrapped, but text with no era name comes back
            ' from it as Date.MinValue and is returned as such.
            Return TryDateParseJP(strDate)
        Catch ex As Exception
            Throw New ExceptionCommon("指定された値は日付として使用できません。", ex)
        End Try
    End Function

    ''' <summary>
    ''' 数値を解析する。
    ''' </summary>
    ''' <param name="strNumber">数値を蓄積している文字列</param>
    ''' <returns>数値</returns>
    ''' <remarks></remarks>
    Public Function ParseInteger(ByRef strNumber As String) As Integer
        ' NumberStyles.Integer accepts surrounding whitespace and a leading sign but no thousands
        ' separators or decimals. Failure throws ExceptionCommon rather than returning 0.
        Dim intResults As Integer = 0
        If Not Integer.TryParse(strNumber, Globalization.NumberStyles.Integer, Me.FormatGG, intResults) Then
            Throw New ExceptionCommon("指定された値は整数値として使用できません。")
        End If
        Return intResults
    End Function

    ''' <summary>
    ''' 西暦文字列に変換する
    ''' </summary>
    ''' <param name="objDate">日付オブジェクト</param>
    ''' <returns>西暦文字列</returns>
    ''' <remarks></remarks>
    Public Function ToGG(ByVal objDate As Object) As String
        ' Defaults to the yyyy/MM/dd form.
        Return Me.ToGG(objDate, GGDATE_SLASH)
    End Function

    ''' <summary>
    ''' 西暦文字列に変換する
    ''' </summary>
    ''' <param name="objDate">日付オブジェクト</param>
    ''' <param name="strFormat">変換形式</param>
    ''' <returns>西暦文字列</returns>
    ''' <remarks></remarks>
    Public Function ToGG(ByVal objDate As Object, ByRef strFormat As String) As String
        ' Dispatch is on the exact runtime type: DateTime is formatted directly, and String is
        ' parsed first with TryParseDate, so era text is accepted. Any other type, or an
        ' unparsable string, is returned through ToString. objDate must not be Nothing, since
        ' GetType is called on it.
        Select Case objDate.GetType()
            Case GetType(DateTime)
                Return DirectCast(objDate, DateTime).ToString(strFormat, FormatGG)
            Case GetType(String)
                Dim datDate As New DateTime
                If Me.TryParseDate(DirectCast(objDate, String), datDate) Then
                    Return datDate.ToString(strFormat, FormatGG)
                End If
        End Select
        Return objDate.ToString()
    End Function

    ''' <summary>
    ''' 和暦文字列に変換する
    ''' </summary>
    ''' <param name="objDate">日付オブジェクト</param>
    ''' <returns>和暦文字列</returns>
    ''' <remarks></remarks>
    Public Function ToJP(ByVal objDate As Object) As String
        ' Defaults to the gy年M月d日 display form, e.g. era name + "7年3月15日".
        Return Me.ToJP(objDate, JPDATE_NORMAL)
    End Function

    ''' <summary>
    ''' 和暦文字列に変換する
    ''' </summary>
    ''' <param name="objDate">日付オブジェクト</param>
    ''' <param name="strFormat">変換形式</param>
    ''' <returns>和暦文字列</returns>
    ''' <remarks></remarks>
    Public Function ToJP(ByVal objDate As Object, ByRef strFormat As String) As String
        ' Uses the same type dispatch as ToGG, with FormatToJP doing the era conversion. If
        ' FormatToJP throws, for instance because mTable is still Nothing before GetFormatData has
        ' run, the date is formatted as Gregorian text with FormatGG. When no era row covers the
        ' date, FormatToJP returns String.Empty and that is returned.
        Select Case objDate.GetType()
            Case GetType(DateTime)
                Dim datDate As DateTime = DirectCast(objDate, DateTime)
                Try
                    Return FormatToJP(datDate, strFormat, True)
                Catch ex As Exception
                    Return datDate.ToString(strFormat, FormatGG)
                End Try
            Case GetType(String)
                Dim datDate As DateTime = New DateTime
                If Me.TryParseDate(DirectCast(objDate, String), datDate) Then
                    Try
                        Return FormatToJP(datDate, strFormat, True)
                    Catch ex As Exception
                        Return datDate.ToString(strFormat, FormatGG)
                    End Try
                End If
        End Select
        Return objDate.ToString()
    End Function

    ''' <summary>
    ''' 和暦文字列に変換する
    ''' </summary>
    ''' <param name="objDate">日付オブジェクト</param>
    ''' <param name="strFormat">変換形式</param>
    ''' <param name="enmKind">変換形式（文字表現）</param>
    ''' <returns>和暦文字列</returns>
    ''' <remarks></remarks>
    Public Function ToJP(ByVal objDate As Object, ByRef strFormat As String, ByRef enmKind As EraNameTextKind) As String
        ' The kanji form is built first and the other kinds are derived from it by text
        ' replacement.
        Dim ResultKnzi As String = Me.ToJP(objDate, strFormat)
        Dim ResultEng As String
        ' Other kinds look for the first era, in FormatDataJPS order, whose c_data occurs in the
        ' kanji result and replace every occurrence of it. If no era name is found, for example
        ' after the Gregorian fallback, the kanji result is returned unchanged.
        If enmKind = EraNameTextKind.NORMAL Then
            Return ResultKnzi
        End If
        Dim strFmtKey As String
        For idxLoop As Integer = 0 To FormatDataJPS.Count - 1
            strFmtKey = CType(FormatDataJPS(idxLoop), String())(0)
            If ResultKnzi.IndexOf(strFmtKey) >= 0 Then
                Select Case enmKind
                    Case EraNameTextKind.ONE_CHAR
                        'e.g. 明44年
                        Return ResultKnzi.Replace(strFmtKey, strFmtKey(0))
                    Case EraNameTextKind.UPPER
                        'e.g. Ｍ44年
                        ResultEng = CType(FormatDataJPS(idxLoop), String())(1)
                        Return ResultKnzi.Replace(strFmtKey, ResultEng.ToUpper)
                    Case EraNameTextKind.LOWER
                        'e.g. m44年
                        ResultEng = CType(FormatDataJPS(idxLoop), String())(1)
                        Return ResultKnzi.Replace(strFmtKey, ResultEng.ToLower)
                    Case EraNameTextKind.NUMBER
                        ' NUMBER takes c_key from FormatDataJPI at the same index, relying on the
                        ' two lists being parallel.
                        Return ResultKnzi.Replace(strFmtKey, CType(FormatDataJPI(idxLoop), Integer())(0).ToString)
                    Case Else
                        Return ResultKnzi '未実装
                End Select
            End If
        Next
        Return ResultKnzi
    End Function

    ''' <summary>
    ''' 数値文字列に変換する
    ''' </summary>
    ''' <param name="objNumber">数値オブジェクト</param>
    ''' <param name="strFormat">変換形式</param>
    ''' <returns>数値文字列</returns>
    ''' <remarks></remarks>
    Public Function ToStringNumber(ByVal objNumber As Object, ByRef strFormat As String) As String
        ' Only the eight listed boxed types get strFormat; any other type, such as UInteger or
        ' ULong, ignores the format and uses plain ToString. Nothing throws at GetType.
        Select Case objNumber.GetType()
            Case GetType(Integer)
                Return DirectCast(objNumber, Integer).ToString(strFormat, FormatGG)
            Case GetType(Long)
                Return DirectCast(objNumber, Long).ToString(strFormat, FormatGG)
            Case GetType(Short)
                Return DirectCast(objNumber, Short).ToString(strFormat, FormatGG)
            Case GetType(Double)
                Return DirectCast(objNumber, Double).ToString(strFormat, FormatGG)
            Case GetType(Decimal)
                Return DirectCast(objNumber, Decimal).ToString(strFormat, FormatGG)
            Case GetType(Single)
                Return DirectCast(objNumber, Single).ToString(strFormat, FormatGG)
            Case GetType(Byte)
                Return DirectCast(objNumber, Byte).ToString(strFormat, FormatGG)
            Case GetType(SByte)
                Return DirectCast(objNumber, SByte).ToString(strFormat, FormatGG)
        End Select
        Return objNumber.ToString()
    End Function

    ''' <summary>
    ''' 日付を解析する。
    ''' </summary>
    ''' <param name="strDate">日付を蓄積している文字列</param>
    ''' <param name="datDate">日付オブジェクト</param>
    ''' <returns>処理の成否</returns>
    ''' <remarks></remarks>
    Public Function TryParseDate(ByRef strDate As String, ByRef datDate As DateTime) As Boolean
        ' Gregorian parsing with FormatGG is tried first, then era text. datDate is left unchanged
        ' when both attempts throw, but is set to Date.MinValue when the era parser finds no era.
        Dim blnResults As Boolean = False
        Try
            datDate = DateTime.Parse(strDate, FormatGG)
            blnResults = True
        Catch ex As Exception
        End Try
        If Not blnResults Then
            Try
                datDate = TryDateParseJP(strDate)
                ' TryDateParseJP returns Date.MinValue rather than throwing when no era name is
                ' found, which is no date.
                blnResults = datDate <> Date.MinValue
            Catch ex As Exception
            End Try
        End If
        Return blnResults
    End Function

    ''' <summary>
    ''' 整数値を解析する。
    ''' </summary>
    ''' <param name="strNumber">数値を蓄積している文字列</param>
    ''' <param name="intNumber">数値</param>
    ''' <returns>処理の成否</returns>
    ''' <remarks></remarks>
    Public Function TryParseInteger(ByRef strNumber As String, ByRef intNumber As Integer) As Boolean
        ' Unlike a bare Integer.TryParse, intNumber keeps its previous value on failure instead of
        ' being set to 0.
        Dim intResults As Integer = 0
        Dim blnResults As Boolean = Integer.TryParse(strNumber, Globalization.NumberStyles.Integer, Me.FormatGG, intResults)
        If blnResults Then
            intNumber = intResults
        End If
        Return blnResults
    End Function

    ''' <summary>
    ''' 整数値を解析する。
    ''' </summary>
    ''' <param name="strNumber">数値を蓄積している文字列</param>
    ''' <param name="intNumber">数値</param>
    ''' <returns>処理の成否</returns>
    ''' <remarks></remarks>
    Public Function TryParseLong(ByRef strNumber As String, ByRef intNumber As Long) As Boolean
        ' Same contract as TryParseInteger, for Long: the target is unchanged on failure.
        Dim intResults As Long = 0
        Dim blnResults As Boolean = Long.TryParse(strNumber, Globalization.NumberStyles.Integer, Me.FormatGG, intResults)
        If blnResults Then
            intNumber = intResults
        End If
        Return blnResults
    End Function

    '==============================================================================
    ' 初期実装 - 末尾に行番号をサフィックスで追加
    ' 26022_1  - テキストボックスから元号，西暦，和暦を取得するパブリック関数を
    '            追加
    '==============================================================================

    ''' <summary>
    ''' テキストボックス内の値から元号を取得する。
    ''' </summary>
    ''' <param name="pInput">元号を取得するテキストボックス要素</param>
    ''' <param name="pZeroFlg">2桁の場合に0パディングするかどうか</param>
    ''' <returns>元号，西暦，和暦（初期実装: 26022_1）</returns>
    Public Function GetEra(ByRef pInput As String, Optional ByVal pZeroFlg As Boolean = True) As String

        '戻り値定義
        Dim strResults As String = String.Empty

        'ローカル変数宣言
        Dim pDate As Integer = Integer.MinValue '検索用
        Dim dr() As DataRow                     'フィルタ用
        Dim dtSearch As DataTable

        'テキストボックスから値を取得する
        If Not Integer.TryParse(pInput, pDate) Then
            ' Non-numeric input returns String.Empty and leaves pInput as it was.
            Return strResults
        End If

        ' mTable must have been loaded by GetFormatData; if it is Nothing, the Select below
        ' throws.
        dtSearch = mTable

        ' Keeps every era that started on or before pDate, a yyyyMMdd number. The last of these,
        ' with rows in the ascending c_skey order GetFormatData loaded, is taken as the era in
        ' force.
        dr = dtSearch.Select("c_skey <= " & pDate)

        Dim intSkey As Integer = Integer.MinValue

        If dr.Length > 0 AndAlso _
                Integer.TryParse(dr(dr.Length - 1).Item("c_skey").ToString(), intSkey) Then
            ' Returns the era name but also rewrites pInput in place. Era year = year of pDate -
            ' year of era start + 1: with c_skey 19890108 and input "19950315", 1995 - 1989 + 1 =
            ' 7, so pInput becomes era name + "7年03月15日". The year is never padded; pZeroFlg only
            ' pads month and day.
            strResults = dr(dr.Length - 1).Item("c_data").ToString()

            '値をテキストボックスにセットする(計算時に代入する)
            '26022_1 intSkey -> pDate に変更
            pInput = strResults + (pDate \ 10000 - intSkey \ 10000 + 1).ToString() + "年"
            If pZeroFlg Then
                pInput = pInput + ((pDate Mod 10000) \ 100).ToString("00") + "月"
                pInput = pInput + (pDate Mod 100).ToString("00") + "日"
            Else
                pInput = pInput + ((pDate Mod 10000) \ 100).ToString() + "月"
                pInput = pInput + (pDate Mod 100).ToString() + "日"
            End If
        End If

        Return strResults

    End Function

    ''' <summary>
    ''' 引数を元に，該当元号名を返す
    ''' </summary>
    ''' <param name="pInput">西暦(数値)</param>
    ''' <returns>元号名（初期実装: 26022_1）</returns>
    Public Function GetEraKanji(ByVal pInput As String) As String

        '戻り値定義
        Dim strResults As String = String.Empty

        'ローカル変数宣言
        Dim pDate As Integer = Integer.MinValue '検索用
        Dim dr() As DataRow                     'フィルタ用
        Dim dtSearch As DataTable

        If Not Integer.TryParse(pInput, pDate) Then
            Return strResults
        End If

        dtSearch = mTable

        ' Same era lookup as GetEra, but it returns c_data only and changes nothing. The result is
        ' empty for non-numeric input or a date before the first era start.
        dr = dtSearch.Select("c_skey <= " & pDate)

        Dim intSkey As Integer = Integer.MinValue

        If dr.Length > 0 AndAlso _
                Integer.TryParse(dr(dr.Length - 1).Item("c_skey").ToString(), intSkey) Then
            strResults = dr(dr.Length - 1).Item("c_data").ToString()
        End If

        Return strResults

    End Function

    ''' <summary>
    ''' 引数を元に，該当元号名称（英語名）を返す
    ''' </summary>
    ''' <param name="pInput">西暦(数値)</param>
    ''' <returns>元号名称（初期実装: 26022_1）</returns>
    Public Function GetEraAlphabet(ByVal pInput As String) As String

        '戻り値定義
        Dim strResults As String = String.Empty

        'ローカル変数宣言
        Dim pDate As Integer = Integer.MinValue '検索用
        Dim dr() As DataRow                     'フィルタ用
        Dim dtSearch As DataTable

        If Not Integer.TryParse(pInput, pDate) Then
            Return strResults
        End If

        dtSearch = mTable

        dr = dtSearch.Select("c_skey <= " & pDate)

        Dim intSkey As Integer = Integer.MinValue

        If dr.Length > 0 AndAlso _
                Integer.TryParse(dr(dr.Length - 1).Item("c_skey").ToString(), intSkey) Then
            ' Returns c_wk, the column ToJP uses for the UPPER and LOWER kinds and TryDateParseJP
            ' strips from input.
            strResults = dr(dr.Length - 1).Item("c_wk").ToString()
        End If

        Return strResults

    End Function

    ''' <summary>
    ''' テキストボックス内の値から年（和暦）を取得する。
    ''' </summary>
    ''' <param name="pInput">年を取得するテキストボックス要素</param>
    ''' <param name="pZeroFlg">2桁の場合に0パディングするかどうか</param>
    ''' <param name="pIsFirst">「元年」表記をするかしないか</param>
    ''' <returns>西暦，和暦（初期実装: 26022_1）</returns>
    Public Function GetYear(ByRef pInput As String, Optional ByVal pZeroFlg As Boolean = True, Optional ByVal pIsFirst As Boolean = False) As String

        '戻り値定義
        Dim strResults As String = String.Empty

        'ローカル変数宣言
        Dim pDate As Integer = Integer.MinValue
        Dim dr() As DataRow
        Dim dtSearch As DataTable

        ' Non-numeric input, or a date before every era start, gives String.Empty.
        If Not Integer.TryParse(pInput, pDate) Then
            Return strResults
        End If

        dtSearch = mTable

        '    *
        '    * 条件に一致するレコードを配列[dr]に格納する
        '    *
        dr = dtSearch.Select("c_skey <= " & pDate)

        Dim intSkey As Integer = Integer.MinValue

        If dr.Length > 0 AndAlso _
                Integer.TryParse(dr(dr.Length - 1).Item("c_skey").ToString(), intSkey) Then
            ' The era year is computed as in GetEra: 19950315 with an era start of 19890108 gives
            ' 7, shown as "07" when pZeroFlg is True.
            Dim intJPYear As Integer = pDate \ 10000 - intSkey \ 10000 + 1
            If pZeroFlg Then
                strResults = intJPYear.ToString("00")
            Else
                strResults = intJPYear.ToString()
            End If

            ' 元 replaces the number only when pIsFirst is set and the era year is 1. pInput is not
            ' modified here even though it is ByRef.
            If pIsFirst AndAlso intJPYear.Equals(1) Then
                strResults = "元"
            End If
        End If

        Return strResults

    End Function

    ''' <summary>
    ''' 和暦文字列に変換する(2桁の場合に0パディングする)
    ''' </summary>
    ''' <param name="pInput">数値型の和暦日付</param>
    ''' <returns>「gy年M月d日」形式の和暦文字列（初期実装: 26022_1）</returns>
    Public Function FormatToJP(ByVal pInput As String) As String
        ' Pads to two digits and writes 元年 for the first year.
        Return FormatToJP(pInput, True, True)
    End Function

    ''' <summary>
    ''' 和暦文字列に変換する
    ''' </summary>
    ''' <param name="pInput">数値型の和暦日付</param>
    ''' <param name="pZeroFlg">2桁の場合に0パディングするかどうか</param>
    ''' <returns>「gy年M月d日」形式の和暦文字列（初期実装: 26022_1）</returns>
    Public Function FormatToJP(ByVal pInput As String, ByVal pZeroFlg As Boolean) As String
        ' Keeps 元年 for the first year.
        Return FormatToJP(pInput, pZeroFlg, True)
    End Function

    ''' <summary>
    ''' 和暦文字列に変換する
    ''' </summary>
    ''' <param name="pInput">日付を8桁の数値</param>
    ''' <param name="pZeroFlg">2桁の場合に0パディングするかどうか</param>
    ''' <returns>「gy年M月d日」形式の和暦文字列（初期実装: 26022_1）</returns>
    Public Function FormatToJP(ByVal pInput As String, ByVal pZeroFlg As Boolean, ByVal pIsFirst As Boolean) As String

        'Variable definition
        Dim strResult As String = String.Empty
        Dim pDate As Integer = Integer.MinValue
        Dim dr As DataRow()
        Dim dtSearch As DataTable
        Dim wkStr As String = String.Empty

        ' pInput must be a yyyyMMdd number; anything else, or a date before every era start, gives
        ' String.Empty.
        If Not Integer.TryParse(pInput, pDate) Then Return strResult

        dtSearch = mTable

        dr = dtSearch.Select("c_skey <= " & pDate)

        Dim intSkey As Integer = Integer.MinValue

        If (dr.Length > 0) AndAlso _
              Integer.TryParse(dr(dr.Length - 1).Item("c_skey").ToString(), intSkey) Then
            strResult = dr(dr.Length - 1).Item("c_data").ToString()

            ' With c_skey 19890108 and pInput "19890108", the era year is 1989 - 1989 + 1 = 1. The
            ' padded output era name + "01年01月08日" becomes era name + "元年01月08日" when pIsFirst is
            ' set.
            Dim intJPYear As Integer = pDate \ 10000 - intSkey \ 10000 + 1
            If pZeroFlg = True Then
                strResult = strResult & intJPYear.ToString("00") & "年"
                strResult = strResult & ((pDate Mod 10000) \ 100).ToString("00") & "月"
                strResult = strResult & (pDate Mod 100).ToString("00") & "日"
            Else
                strResult = strResult & intJPYear.ToString() & "年"
                strResult = strResult & ((pDate Mod 10000) \ 100).ToString() & "月"
                strResult = strResult & (pDate Mod 100).ToString() & "日"
            End If
            wkStr = String.Empty
            If intJPYear.Equals(1) Then
                If pIsFirst Then
                    If pZeroFlg Then
                        strResult = strResult.Replace("01年", "元年")
                    Else
                        ' Without padding the year reads "1年", so the shorter pattern is replaced.
                        strResult = strResult.Replace("1年", "元年")
                    End If
                End If
            End If
        End If

        Return strResult

    End Function

    ''' <summary>
    ''' 西暦日付から和暦表現に変換する
    ''' </summary>
    ''' <param name="pInput">西暦</param>
    ''' <param name="pFormat">変換形式</param>
    ''' <param name="pIsFirst">「元年」表記をするかしないか</param>
    ''' <returns>和暦表現（初期実装: 26022_1）</returns>
    Public Function FormatToJP(ByVal pInput As Date, ByVal pFormat As String, ByVal pIsFirst As Boolean) As String

        'Variable definition
        Dim strResult As String = String.Empty
        Dim pDate As Integer = Integer.MinValue
        Dim dr As DataRow()
        Dim strFormatText As String = String.Empty
        Dim strGGDate As String = String.Empty
        Dim dtSearch As DataTable

        ' The date's own yyyyMMdd digits drive the era lookup, whatever pFormat is.
        If Not Integer.TryParse(pInput.ToString(GGDATE_NUMBER), pDate) Then Return strResult

        ' gyy must be replaced before gy, or "gyy" would turn into "yyyyy". The era year that
        ' later takes the place of these four digits is zero-padded to two digits for gyy.
        strFormatText = pFormat.Replace("gyy", "yyyy").Replace("gy", "yyyy")
        ' This text is produced with the current culture, not FormatGG, so a "/" in pFormat
        ' becomes the machine's date separator.
        strGGDate = pInput.ToString(strFormatText)

        dtSearch = mTable

        dr = dtSearch.Select("c_skey <= " & pDate)

        Dim intSkey As Integer = Integer.MinValue

        If (dr.Length > 0) AndAlso _
              Integer.TryParse(dr(dr.Length - 1).Item("c_skey").ToString(), intSkey) Then
            strResult = dr(dr.Length - 1).Item("c_data").ToString()

            Dim intJPYear As Integer = pDate \ 10000 - intSkey \ 10000 + 1

            If strFormatText.IndexOf("yyyy") >= 0 Then
                ' The first four characters of the Gregorian text are taken as the year, so
                ' pFormat is expected to start with gy or gyy. Every occurrence of those four
                ' characters is replaced by era name plus era year, padded to two digits only for
                ' gyy. For "gy/M/d" and 1995-03-15 in an era starting 19890108, "1995/3/15"
                ' becomes era name + "7/3/15".
                strResult = strGGDate.Replace(strGGDate.Substring(0, 4), strResult & intJPYear.ToString(If(pFormat.IndexOf("gyy") >= 0, "00", "0")))
                If intJPYear.Equals(1) Then
                    If pIsFirst Then
                        ' 元年 is written only when 年 follows the year in the format, e.g. "gy年".
                        strResult = strResult.Replace("1年", "元年")
                    End If
                End If
            Else
                ' A format with neither gy nor yyyy is returned as plain formatted text, still
                ' only when an era covers the date.
                strResult = strGGDate
            End If
        End If

        Return strResult

    End Function

    ''' <summary>
    ''' 和暦一覧をJSONで返す
    ''' </summary>
    ''' <returns>和暦一覧（JSON）</returns>
    Public Function GetEraList() As String

        '戻り値定義
        Dim strResult As String = String.Empty

        'ローカル変数定義
        Dim js As New JavaScriptSerializer
        Dim wk As String = String.Empty
        Dim strNo As String
        Dim strGG As String
        Dim strEra As String
        Dim strEra_a As String

        Dim eraList As New List(Of EraInfo)

        ' Reads mTable directly, so GetFormatData must have run. Rows are emitted in table order,
        ' including rows the parallel lists skipped, with every column as text.
        For idxLoop As Integer = 0 To mTable.Rows.Count - 1

            strNo = mTable.Rows(idxLoop).Item("c_key").ToString()
            strGG = mTable.Rows(idxLoop).Item("c_skey").ToString()
            strEra = mTable.Rows(idxLoop).Item("c_data").ToString()
            strEra_a = mTable.Rows(idxLoop).Item("c_wk").ToString()

            eraList.Add(New EraInfo With {
                            .no = strNo,
                            .year = strGG,
                            .era = strEra,
                            .era_a = strEra_a})

        Next idxLoop

        ' JavaScriptSerializer writes each EraInfo's public properties, so the JSON is an array of
        ' objects with keys no, year, era and era_a holding c_key, c_skey, c_data and c_wk.
        strResult = js.Serialize(eraList)

        Return strResult

    End Function

    ''' <summary>
    ''' 和暦日付を西暦日付に変換する
    ''' </summary>
    ''' <param name="strDate">和暦日付（日本語含む）</param>
    ''' <returns>西暦日付</returns>
    Public Function TryDateParseJP(ByVal strDate As String) As Date

        Dim objMstGG As Date = Nothing
        Dim objWrkGG As Date = Nothing
        Dim objJpGG As Date = Nothing

        Dim strMstWK As String
        Dim strMstJP As String
        Dim intYear As Integer = 0
        ' Date.MinValue is the result when mTable is Nothing or empty, or when no era matches;
        ' objJpGG also starts at that value, so both branches below then give Date.MinValue.
        Dim objDefGG As Date = Date.MinValue

        '"元年"->"1年"への置換
        strDate = strDate.Replace("元年", "1年")

        If (Me.mTable IsNot Nothing AndAlso Me.mTable.Rows.Count > 0) Then

            ' Rows are scanned in table order, and the first whose c_wk or c_data occurs anywhere
            ' in the text is used. Both names are removed so only the numeric part remains.
            For idx As Integer = 0 To Me.mTable.Rows.Count - 1
                strMstWK = Me.mTable.Rows(idx)("c_wk").ToString()
                strMstJP = Me.mTable.Rows(idx)("c_data").ToString()
                If (strDate.IndexOf(strMstWK) >= 0 OrElse strDate.IndexOf(strMstJP) >= 0) Then

                    If strDate.IndexOf(strMstWK) >= 0 Then
                        strDate = strDate.Replace(strMstWK, "")
                    End If

                    If strDate.IndexOf(strMstJP) >= 0 Then
                        strDate = strDate.Replace(strMstJP, "")
                    End If

                    ' Month and day come from Date.Parse of the remaining text under the current
                    ' culture. If that text cannot be parsed, the exception leaves this method;
                    ' TryParseDate swallows it and ParseDate wraps it.
                    objWrkGG = Date.Parse(strDate)

                    '年部分の解析
                    If strDate.IndexOf(".") >= 0 Then
                        ' The era year is the number before the first ".", "/" or 年, minus one, so
                        ' both "7年3月15日" and "7/3/15" give 6.
                        intYear = Integer.Parse(strDate.Substring(0, strDate.IndexOf("."))) - 1
                    ElseIf strDate.IndexOf("/") >= 0 Then
                        intYear = Integer.Parse(strDate.Substring(0, strDate.IndexOf("/"))) - 1
                    Else
                        intYear = Integer.Parse(strDate.Substring(0, strDate.IndexOf("年"))) - 1
                    End If

                    ' c_skey is turned into a slash-separated date with IntDateSprit, and the
                    ' result year is the era start year plus intYear. An era start of 19890108
                    ' with era year 7 gives 1995, combined with the parsed month and day. A c_skey
                    ' that does not parse lets the scan continue over later rows with the already
                    ' stripped text.
                    If Date.TryParse(IntDateSprit(Me.mTable.Rows(idx)("c_skey").ToString()), objMstGG) Then
                        objJpGG = New Date(objMstGG.AddYears(intYear).Year, objWrkGG.Month, objWrkGG.Day)
                        Exit For
                    End If
                End If
            Next

            If (IsDate(objJpGG)) Then
                TryDateParseJP = objJpGG
            Else
                TryDateParseJP = objDefGG
            End If
        Else
            TryDateParseJP = objDefGG
        End If

    End Function

#End Region

#Region " プライベート･メソッド "

    ''' <summary>
    ''' 文字列を内蔵の書式に適合させ日付文字列に変換する
    ''' </summary>
    ''' <param name="strInput">入力値</param>
    ''' <param name="strInputEraName">入力されている和暦名</param>
    ''' <param name="strBasisEraName">入力されている和暦名(基礎となる和暦名)</param>
    ''' <param name="strTextJP">返却用文字列(和暦ベース)</param>
    ''' <returns>処理の成否</returns>
    ''' <remarks></remarks>
    Private Function actionControlToDateText(ByRef strInput As String, _
                                                    ByRef strInputEraName As String, _
                                                    ByRef strBasisEraName As String, _
                                                    ByRef strTextJP As String) As Boolean

        'ローカル変数宣言
        Dim strTemp As String = String.Empty
        Dim strSeparator As String
        Dim intCount As Integer
        Dim datResults As DateTime

        ' Only a prefix at position 0 counts. Otherwise strTemp stays empty, its length 0 falls to
        ' Case Else, strTextJP is set to the input and False is returned.
        If strInput.IndexOf(strInputEraName) = 0 Then
            strTemp = strInput.Substring(strInputEraName.Length)
        End If

        intCount = strTemp.Length
        strSeparator = AppGlobal.Format.FormatGG.DateSeparator

        ' The digits after the prefix must be 2, 4 or 6 long (yy, yyMM or yyMMdd). A missing month
        ' or day is filled with "01", so "07" becomes "07/01/01" with the FormatGG separator.
        Select Case intCount
            Case 2
                strTemp = strTemp & strSeparator & "01" & strSeparator & "01"
            Case 4
                strTemp = strTemp.Substring(0, 2) & strSeparator & strTemp.Substring(2, 2) & strSeparator & "01"
            Case 6
                strTemp = strTemp.Substring(0, 2) & strSeparator & strTemp.Substring(2, 2) & strSeparator _
                & strTemp.Substring(4, 2)
            Case Else
                strTextJP = strInput
                Return False
        End Select

        datResults = DateTime.MinValue

        ' The full era name (strBasisEraName), not the typed prefix, is put back in front so
        ' TryDateParseJP can find it in the master. The date is then re-rendered by ToJP in
        ' gy年M月d日 form.
        If AppGlobal.Format.TryParseDate(strBasisEraName & strTemp, datResults) Then

            strTemp = AppGlobal.Format.ToJP(datResults)

            ' The filled-in month and day are cut away again: two digits keep the text up to 年,
            ' four up to 月, and six keep the full date.
            Select Case intCount
                Case 2
                    strTemp = strTemp.Substring(0, strTemp.LastIndexOf("年"c) + 1)
                Case 4
                    strTemp = strTemp.Substring(0, strTemp.LastIndexOf("月"c) + 1)
            End Select

            strTextJP = strTemp
            Return True

        End If

        ' Digits that TryParseDate cannot turn into a date return False and leave strTextJP as it
        ' was.
        Return False
    End Function

    ''' <summary>
    ''' 指定された値から文字列を取得する。
    ''' </summary>
    ''' <param name="objValue">データ</param>
    ''' <returns>文字列</returns>
    ''' <remarks></remarks>
    Private Function getString(ByRef objValue As Object) As String
        ' DBNull maps to String.Empty.
        Return Me.getString(objValue, String.Empty)
    End Function

    ''' <summary>
    ''' 指定された値から文字列を取得する。
    ''' </summary>
    ''' <param name="objValue">データ</param>
    ''' <param name="strNullValue">NULL の場合に返す文字列</param>
    ''' <returns>文字列</returns>
    ''' <remarks></remarks>
    Private Function getString(ByRef objValue As Object, ByRef strNullValue As String) As String
        ' DBNull returns strNullValue, and a String is returned by a direct cast. Any other type
        ' falls back to ToString when the cast throws, so an Integer column yields its digits.
        ' Nothing itself comes back as Nothing.
        If IsDBNull(objValue) Then
            Return strNullValue
        Else
            Try
                Return DirectCast(objValue, String)
            Catch ex As Exception
                Return objValue.ToString()
            End Try
        End If
    End Function

#End Region

End Class
