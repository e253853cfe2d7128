' Holds the settings for one message (text, how it is shown, icon, background flash, sound and
' dialog box title and colors) plus fixed flags that say which parts may be edited and at what
' level. Each per-message setting lives in a three-slot array: slot 0 holds the defaults set by
' the constructor, slot 1 the committed values read by the property getters, and slot 2 the
' pending values written by the setters and by GetValue. GetValue loads a DataTable row into slot
' 2 and commits it to slot 1, ClearEdit copies slot 1 back over slot 2, ResetDefault copies slot 0
' into both, and Save writes slot 2 to [メッセージマスタ]. A setter's change shows through its getter only
' after something copies it into slot 1, and only GetValue copies slot 2 there.
Imports System.Data
Imports System.Data.Common

Public Class MessageValue
    Private mID As MessageID
    Private mKind As MessageTypeCustomKind
    Private mName As String
    Private mExplanation As String
    ''' <summary>
    ''' Save compares this against AppGlobal.User.Level, and GetValue loads nothing when it is above
    ''' Byte.MaxValue.
    ''' </summary>
    Private mEditLevel As Integer
    Private mIsEditShowKind As Boolean
    Private mIsEditText As Boolean
    Private mIsEditIcon As Boolean
    Private mIsEditFlash As Boolean
    Private mIsEditSound As Boolean
    Private mIsEditBox As Boolean
    Private mIsAlert As Boolean
    ''' <summary>
    ''' Each array below has indices 0 to 2 after the constructor: 0 for defaults, 1 for committed
    ''' values and 2 for pending values. copyInnerValue moves all thirteen of them together, so a
    ''' new per-message setting needs a ReDim here, a slot 0 default, a line in copyInnerValue and
    ''' handling in GetValue and Save.
    ''' </summary>
    Private mText() As String
    Private mShowKind() As MessageShowKind
    Private mIconType() As MessageIconKind
    Private mIconLocation() As String
    Private mBackFlashCount() As Byte
    Private mBackFlashTime() As Short
    Private mBackFlashColor1() As Integer
    Private mBackFlashColor2() As Integer
    Private mSoundKind() As SoundKind
    Private mSoundLocation() As String
    Private mBoxTitle() As String
    Private mBoxBackColor() As Integer
    Private mBoxForeColor() As Integer

    ''' <summary>
    ''' Only slot 0 is filled here, and the closing ResetDefault copies it into slots 1 and 2, so a
    ''' new object reads and edits the defaults until GetValue runs.
    ''' </summary>
    Public Sub New(ByRef intID As MessageID, ByRef intKind As MessageTypeCustomKind, ByRef strName As String, ByRef strDefaultText As String, ByRef intDefaultShowKind As MessageShowKind, ByRef strExplanation As String, ByRef intEditLevel As Integer, ByRef isEditShowKind As Boolean, ByRef isEditText As Boolean, ByRef isEditIcon As Boolean, ByRef isEditFlash As Boolean, ByRef isEditSound As Boolean, ByRef isEditBox As Boolean, ByRef isAlert As Boolean)

        Me.mID = intID
        Me.mKind = intKind
        Me.mName = strName
        Me.mExplanation = strExplanation
        Me.mEditLevel = intEditLevel
        Me.mIsEditShowKind = isEditShowKind
        Me.mIsEditText = isEditText
        Me.mIsEditIcon = isEditIcon
        Me.mIsEditFlash = isEditFlash
        Me.mIsEditSound = isEditSound
        Me.mIsEditBox = isEditBox
        Me.mIsAlert = isAlert

        ' ReDim with an upper bound of 2 gives three elements, one per slot.
        ReDim Me.mText(2)
        ReDim Me.mShowKind(2)
        ReDim Me.mIconType(2)
        ReDim Me.mIconLocation(2)
        ReDim Me.mBackFlashCount(2)
        ReDim Me.mBackFlashTime(2)
        ReDim Me.mBackFlashColor1(2)
        ReDim Me.mBackFlashColor2(2)
        ReDim Me.mSoundKind(2)
        ReDim Me.mSoundLocation(2)
        ReDim Me.mBoxTitle(2)
        ReDim Me.mBoxBackColor(2)
        ReDim Me.mBoxForeColor(2)

        Me.mText(0) = strDefaultText
        Me.mShowKind(0) = intDefaultShowKind
        ' The default icon and sound follow the default show kind: NONE and STATUSBAR get neither,
        ' BOX_OK gets the information icon with the asterisk sound, and any other kind gets the
        ' question icon and question sound.
        Select Case (Me.mShowKind(0))
            Case MessageShowKind.NONE
                Me.mIconType(0) = MessageIconKind.NONE
                Me.mSoundKind(0) = Global.teltarix.controls.SoundKind.NONE
            Case MessageShowKind.STATUSBAR
                Me.mIconType(0) = MessageIconKind.NONE
                Me.mSoundKind(0) = Global.teltarix.controls.SoundKind.NONE
            Case MessageShowKind.BOX_OK
                Me.mIconType(0) = MessageIconKind.SYS_INFORMATION
                Me.mSoundKind(0) = Global.teltarix.controls.SoundKind.SYSTEM_ASTERISK
            Case Else
                Me.mIconType(0) = MessageIconKind.SYS_QUESTION
                Me.mSoundKind(0) = Global.teltarix.controls.SoundKind.SYSTEM_QUESTION
        End Select
        Me.mIconLocation(0) = String.Empty
        Me.mSoundLocation(0) = String.Empty
        ' Flash defaults to zero count and zero time, and every default color is Integer.MinValue,
        ' the same value inputColorValue produces for any negative input.
        Me.mBackFlashCount(0) = 0
        Me.mBackFlashTime(0) = 0
        Me.mBackFlashColor1(0) = Integer.MinValue
        Me.mBackFlashColor2(0) = Integer.MinValue
        Me.mBoxTitle(0) = String.Empty
        Me.mBoxBackColor(0) = Integer.MinValue
        Me.mBoxForeColor(0) = Integer.MinValue

        Me.ResetDefault()
    End Sub

    ReadOnly Property ID() As MessageID
        Get
            ID = mID
        End Get
    End Property

    ReadOnly Property Kind() As MessageTypeCustomKind
        Get
            Kind = mKind
        End Get
    End Property

    ReadOnly Property Name() As String
        Get
            Name = mName
        End Get
    End Property

    Public Property Text() As String
        Get
            ' Text is stored with "↓" in place of each CRLF. The getter turns it back, so a stored
            ' "A↓B" reads as A, CRLF, B.
            Text = mText(1).Replace("↓", vbCrLf)
        End Get
        Set(ByVal Value As String)
            ' The reverse mapping runs on the pending slot only, and unlike ShowKind this setter
            ' does not check mIsEditText.
            mText(2) = Value.Replace(vbCrLf, "↓")
        End Set
    End Property

    Public Property [ShowKind]() As MessageShowKind
        Get
            ShowKind = mShowKind(1)
        End Get
        Set(ByVal value As MessageShowKind)
            ' When the show kind is not editable the value is dropped without any error, and Save
            ' later forces slot 2 back to the default.
            If mIsEditShowKind Then
                mShowKind(2) = value
            End If
        End Set
    End Property

    Public Property IconType() As MessageIconKind
        Get
            IconType = Me.mIconType(1)
        End Get
        Set(ByVal value As MessageIconKind)
            Me.mIconType(2) = value
        End Set
    End Property

    Public Property IconLocation() As String
        Get
            IconLocation = Me.mIconLocation(1)
        End Get
        Set(ByVal Value As String)
            mIconLocation(2) = Value
        End Set
    End Property

    Public Property BackFlashCount() As Byte
        Get
            BackFlashCount = mBackFlashCount(1)
        End Get
        Set(ByVal Value As Byte)
            mBackFlashCount(2) = Value
        End Set
    End Property

    Public Property BackFlashTime() As Short
        Get
            BackFlashTime = mBackFlashTime(1)
        End Get
        Set(ByVal Value As Short)
            ' The time is kept as a multiple of 10 between 0 and 2550, because Save stores it
            ' divided by 10 in a range that fits a byte. For example, 1234 becomes 123 and is
            ' stored as 1230, 5000 becomes 500, is capped at 255 and stored as 2550, and -30
            ' becomes 0.
            Value = Value \ 10
            Value = Math.Max(0S, Value)
            Value = Math.Min(Byte.MaxValue, Value)
            mBackFlashTime(2) = Value * 10
        End Set
    End Property

    Public Property BackFlashColor1() As Integer
        Get
            BackFlashColor1 = mBackFlashColor1(1)
        End Get
        Set(ByVal Value As Integer)
            ' Colors go through inputColorValue, so a negative value becomes Integer.MinValue and
            ' anything above &HFFFFFF is capped at &HFFFFFF.
            mBackFlashColor1(2) = inputColorValue(Value)
        End Set
    End Property

    Public Property BackFlashColor2() As Integer
        Get
            BackFlashColor2 = mBackFlashColor2(1)
        End Get
        Set(ByVal Value As Integer)
            mBackFlashColor2(2) = inputColorValue(Value)
        End Set
    End Property

    Public Property [SoundKind]() As SoundKind
        Get
            Return mSoundKind(1)
        End Get
        Set(ByVal value As SoundKind)
            Me.mSoundKind(2) = value
        End Set
    End Property

    Public Property SoundLocation() As String
        Get
            Return Me.mSoundLocation(1)
        End Get
        Set(ByVal value As String)
            Me.mSoundLocation(2) = value
        End Set
    End Property

    Public Property BoxTitle() As String
        Get
            Return Me.mBoxTitle(1)
        End Get
        Set(ByVal value As String)
            Me.mBoxTitle(2) = value
        End Set
    End Property

    Public Property BoxBackColor() As Integer
        Get
            Return Me.mBoxBackColor(1)
        End Get
        Set(ByVal value As Integer)
            Me.mBoxBackColor(2) = Me.inputColorValue(value)
        End Set
    End Property

    Public Property BoxForeColor() As Integer
        Get
            Return Me.mBoxForeColor(1)
        End Get
        Set(ByVal value As Integer)
            Me.mBoxForeColor(2) = Me.inputColorValue(value)
        End Set
    End Property

    ReadOnly Property Explanation() As String
        Get
            Explanation = mExplanation
        End Get
    End Property

    ReadOnly Property IsAlert() As Boolean
        Get
            IsAlert = Me.mIsAlert
        End Get
    End Property

    ReadOnly Property EditLevel() As Integer
        Get
            EditLevel = Me.mEditLevel
        End Get
    End Property

    ReadOnly Property IsEditShowKind() As Boolean
        Get
            IsEditShowKind = Me.mIsEditShowKind
        End Get
    End Property

    ReadOnly Property IsEditText() As Boolean
        Get
            IsEditText = Me.mIsEditText
        End Get
    End Property

    ReadOnly Property IsEditIcon() As Boolean
        Get
            IsEditIcon = Me.mIsEditIcon
        End Get
    End Property

    ReadOnly Property IsEditFlash() As Boolean
        Get
            IsEditFlash = Me.mIsEditFlash
        End Get
    End Property

    ReadOnly Property IsEditSound() As Boolean
        Get
            IsEditSound = Me.mIsEditSound
        End Get
    End Property

    ReadOnly Property IsEditBox() As Boolean
        Get
            IsEditBox = Me.mIsEditBox
        End Get
    End Property

    ReadOnly Property DefaultText() As String
        Get
            DefaultText = Me.mText(0).Replace("↓", vbCrLf)
        End Get
    End Property

    ReadOnly Property DefaultShowKind() As MessageShowKind
        Get
            DefaultShowKind = Me.mShowKind(0)
        End Get
    End Property

    ReadOnly Property DefaultIconType() As MessageIconKind
        Get
            DefaultIconType = Me.mIconType(0)
        End Get
    End Property

    ReadOnly Property DefaultIconFilePath() As String
        Get
            DefaultIconFilePath = Me.mIconLocation(0)
        End Get
    End Property

    ReadOnly Property DefaultBackFlashCount() As Byte
        Get
            DefaultBackFlashCount = Me.mBackFlashCount(0)
        End Get
    End Property

    ReadOnly Property DefaultBackFlashTime() As Short
        Get
            DefaultBackFlashTime = Me.mBackFlashTime(0)
        End Get
    End Property

    ReadOnly Property DefaultBackFlashColor1() As Integer
        Get
            DefaultBackFlashColor1 = Me.mBackFlashColor1(0)
        End Get
    End Property

    ReadOnly Property DefaultBackFlashColor2() As Integer
        Get
            DefaultBackFlashColor2 = Me.mBackFlashColor2(0)
        End Get
    End Property

    ReadOnly Property DefaultSoundKind() As SoundKind
        Get
            DefaultSoundKind = Me.mSoundKind(0)
        End Get
    End Property

    ReadOnly Property DefaultSoundLocation() As String
        Get
            DefaultSoundLocation = Me.mSoundLocation(0)
        End Get
    End Property

    ReadOnly Property DefaultBoxTitle() As String
        Get
            DefaultBoxTitle = Me.mBoxTitle(0)
        End Get
    End Property

    ReadOnly Property DefaultBoxBackColor() As Integer
        Get
            DefaultBoxBackColor = Me.mBoxBackColor(0)
        End Get
    End Property

    ReadOnly Property DefaultBoxForeColor() As Integer
        Get
            DefaultBoxForeColor = Me.mBoxForeColor(0)
        End Get
    End Property

    ''' <summary>
    ''' Throws away pending edits by copying the committed slot 1 over slot 2. Slot 1 itself is left
    ''' as it was.
    ''' </summary>
    Public Sub [ClearEdit]()
        Me.copyInnerValue(1, 2)
    End Sub

    Public Sub [GetValue](ByRef datTable As DataTable)
        ' Resetting first means every early exit below, and every failed load, leaves slots 1 and
        ' 2 holding the defaults.
        Me.ResetDefault()
        If Me.mEditLevel > Byte.MaxValue Then Exit Sub
        If datTable Is Nothing Then Exit Sub
        If datTable.Rows.Count < 1 Then Exit Sub

        Dim Err As MessageDialogErrorException = Nothing
        Try
            Dim datRow As DataRow = Nothing

            ' The first lookup wants the row for this exact ID and screen kind. The enum values
            ' are built into the filter text as plain numbers.
            Dim strFilter As String = "[ID]=" + Convert.ToInt32(mID).ToString + " AND [画面種別]=" + Convert.ToByte(mKind).ToString
            Dim datRows As DataRow() = datTable.Select(strFilter)
            If datRows IsNot Nothing AndAlso datRows.Length > 0 Then
                datRow = datRows(0)
            End If

            ' If no row matches the specific screen kind, the GENERAL row for the same ID is used
            ' as a fallback. When both are missing, only the defaults remain.
            If datRow Is Nothing And mKind <> MessageTypeCustomKind.GENERAL Then
                strFilter = "[ID]=" + Convert.ToInt32(mID).ToString + " AND [画面種別]=" + Convert.ToByte(MessageTypeCustomKind.GENERAL).ToString
                datRows = datTable.Select(strFilter)
                If datRows IsNot Nothing AndAlso datRows.Length > 0 Then
                    datRow = datRows(0)
                End If
            End If

            If datRow IsNot Nothing Then
                ' Each column falls back to its slot 0 default when it is DBNull, cannot be parsed
                ' or is out of range for its type. Slot 2 is filled first so that slot 1 changes
                ' only if the whole load succeeds.
                Me.mText(2) = getString(datRow.Item("メッセージ"), Me.mText(0))

                Me.mIconType(2) = getIntegerIconKind(datRow.Item("アイコン種別"), Me.mIconType(0))
                Me.mIconLocation(2) = getString(datRow.Item("アイコンファイルパス"), Me.mIconLocation(0))

                Me.mBackFlashCount(2) = getByte(datRow.Item("フラッシュ回数"), Me.mBackFlashCount(0))
                ' The column holds tenths, so the default is divided by 10 before the fallback and
                ' the result is multiplied back. A stored 25 gives 250, and DBNull with a default
                ' of 0 gives 0.
                Me.mBackFlashTime(2) = getShort(datRow.Item("フラッシュ間隔"), Me.mBackFlashTime(0) \ 10) * 10S
                Me.mBackFlashColor1(2) = getIntegerColor(datRow.Item("フラッシュ色1"), Me.mBackFlashColor1(0))
                Me.mBackFlashColor2(2) = getIntegerColor(datRow.Item("フラッシュ色2"), Me.mBackFlashColor2(0))

                Me.mSoundKind(2) = getIntegerSoundKind(datRow.Item("音声種別"), Me.mSoundKind(0))
                Me.mSoundLocation(2) = getString(datRow.Item("音声ファイルパス"), Me.mSoundLocation(0))

                Me.mBoxTitle(2) = getString(datRow.Item("ボックスタイトル"), Me.mBoxTitle(0))
                Me.mBoxBackColor(2) = getIntegerColor(datRow.Item("ボックス背景色"), Me.mBoxBackColor(0))
                Me.mBoxForeColor(2) = getIntegerColor(datRow.Item("ボックス文字色"), Me.mBoxForeColor(0))

                ' The show kind column is read only when the show kind is editable. Otherwise slot
                ' 2 keeps the default copied in by ResetDefault.
                If Me.mIsEditShowKind Then
                    Me.mShowKind(2) = getIntegerShowKind(datRow.Item("表示状態"), Me.mShowKind(0))
                End If
            End If
        Catch exp As MessageDialogErrorException
            Err = exp
        Catch exp As Exception
            Err = New ExceptionDbSelect(exp.Message, exp)
        End Try

        If Err Is Nothing Then
            ' The commit to slot 1 happens only on success, and it is the only place where pending
            ' values become visible through the getters.
            Me.copyInnerValue(2, 1)
        End If

        If Err IsNot Nothing Then Throw Err
    End Sub

    ''' <summary>
    ''' Copies the defaults into both the committed and the pending slot, discarding any loaded or
    ''' edited values.
    ''' </summary>
    Public Sub [ResetDefault]()
        Me.copyInnerValue(0, 1)
        Me.copyInnerValue(0, 2)
    End Sub

    Public Sub [Save](ByRef objCommand As System.Data.Common.DbCommand)
        ' A user whose level is below mEditLevel gets a silent no-op with no exception, while a
        ' missing command raises ExceptionDbUpdate.
        If AppGlobal.User.Level < Me.mEditLevel Then Exit Sub
        If objCommand Is Nothing Then Throw New ExceptionDbUpdate("保存するための準備ができていません。")

        ' A show kind that is not editable is always saved as its default, whatever slot 2 held.
        If Not mIsEditShowKind Then mShowKind(2) = mShowKind(0)
        Dim strFilter As String = " WHERE [ID]=" + Convert.ToInt32(mID).ToString + " AND [画面種別]=" + Convert.ToByte(Me.mKind).ToString

        ' colKey and colVal are parallel lists, where index n of one pairs with index n of the
        ' other. The same pairs build both the UPDATE and the fallback INSERT, so they must stay
        ' aligned. String values are quoted with any single quotes doubled, and numbers are
        ' written as text.
        Dim colKey As ArrayList = New ArrayList
        Dim colVal As ArrayList = New ArrayList
        colKey.Add("[ID]") : colVal.Add(Convert.ToInt16(mID).ToString)
        colKey.Add("[画面種別]") : colVal.Add(Convert.ToByte(Me.mKind).ToString)
        colKey.Add("[表示状態]") : colVal.Add(Convert.ToByte(Me.mShowKind(2)).ToString)
        colKey.Add("[メッセージ]") : colVal.Add("'" + mText(2).Replace("'", "''") + "'")
        colKey.Add("[アイコン種別]") : colVal.Add(Convert.ToByte(Me.mIconType(2)).ToString)
        colKey.Add("[アイコンファイルパス]") : colVal.Add("'" + Me.mIconLocation(2).Replace("'", "''") + "'")
        colKey.Add("[フラッシュ回数]") : colVal.Add(mBackFlashCount(2).ToString)
        ' Stored in tenths to match the read in GetValue, so 2550 is written as 255.
        colKey.Add("[フラッシュ間隔]") : colVal.Add((mBackFlashTime(2) \ 10).ToString)
        colKey.Add("[フラッシュ色1]") : colVal.Add(mBackFlashColor1(2).ToString)
        colKey.Add("[フラッシュ色2]") : colVal.Add(mBackFlashColor2(2).ToString)
        colKey.Add("[音声種別]") : colVal.Add(Convert.ToByte(Me.mSoundKind(2)).ToString)
        colKey.Add("[音声ファイルパス]") : colVal.Add("'" + Me.mSoundLocation(2).Replace("'", "''") + "'")
        colKey.Add("[ボックスタイトル]") : colVal.Add("'" + Me.mBoxTitle(2).Replace("'", "''") + "'")
        colKey.Add("[ボックス背景色]") : colVal.Add(Me.mBoxBackColor(2).ToString)
        colKey.Add("[ボックス文字色]") : colVal.Add(Me.mBoxForeColor(2).ToString)
        ' The value is an SQL expression from GetServerNowSql, so it is placed without quotes and
        ' the server supplies the timestamp.
        colKey.Add("[UpdateTime]") : colVal.Add(AppGlobal.DB.GetServerNowSql())
        colKey.Add("[UpdateUser]") : colVal.Add("'" + AppGlobal.User.UserID.Replace("'", "''") + "'")

        Dim strSql As String = "UPDATE [メッセージマスタ] SET "
        Dim cntVal As Integer
        For cntVal = 0 To colKey.Count - 1
            If cntVal = 0 Then
                strSql = strSql + CType(colKey(cntVal), String) + "=" + CType(colVal(cntVal), String)
            Else
                strSql = strSql + "," + CType(colKey(cntVal), String) + "=" + CType(colVal(cntVal), String)
            End If
        Next cntVal
        ' The WHERE clause matches the first lookup in GetValue, with the same ID and screen kind
        ' but no GENERAL fallback, so saving always writes a row for this exact screen kind.
        strSql = strSql + strFilter + ";"

        Try
            objCommand.CommandText = strSql
            Dim cntRow As Integer = objCommand.ExecuteNonQuery()
            ' When the UPDATE touches no rows, the same columns and values are inserted as a new
            ' row.
            If cntRow = 0 Then
                strSql = "INSERT INTO [メッセージマスタ]("
                For cntVal = 0 To colKey.Count - 1
                    If cntVal = 0 Then
                        strSql = strSql + CType(colKey(cntVal), String)
                    Else
                        strSql = strSql + "," + CType(colKey(cntVal), String)
                    End If
                Next cntVal
                strSql = strSql + ")VALUES("
                For cntVal = 0 To colVal.Count - 1
                    If cntVal = 0 Then
                        strSql = strSql + CType(colVal(cntVal), String)
                    Else
                        strSql = strSql + "," + CType(colVal(cntVal), String)
                    End If
                Next cntVal
                strSql = strSql + ");"
                objCommand.CommandText = strSql
                cntRow = objCommand.ExecuteNonQuery()
            End If

            ' Any affected row count other than exactly one, from either the UPDATE or the INSERT,
            ' is reported as ExceptionDbUpdate.
            If cntRow <> 1 Then Throw New ExceptionDbUpdate("メッセージ設定を更新できませんでした。")
        Catch exp As System.Data.OleDb.OleDbException
            Throw exp
        Catch exp As Exception
            Throw New ExceptionDbUpdate(exp.Message, exp)
        End Try
    End Sub

    ''' <summary>
    ''' Copies every per-slot array from one slot index to another. Callers use the pairs (0,1),
    ''' (0,2), (1,2) and (2,1).
    ''' </summary>
    Private Sub [copyInnerValue](ByRef idxFrom As Integer, ByRef idxTo As Integer)
        Me.mText(idxTo) = Me.mText(idxFrom)
        Me.mShowKind(idxTo) = mShowKind(idxFrom)
        Me.mIconType(idxTo) = Me.mIconType(idxFrom)
        Me.mIconLocation(idxTo) = Me.mIconLocation(idxFrom)
        Me.mBackFlashCount(idxTo) = Me.mBackFlashCount(idxFrom)
        Me.mBackFlashTime(idxTo) = Me.mBackFlashTime(idxFrom)
        Me.mBackFlashColor1(idxTo) = Me.mBackFlashColor1(idxFrom)
        Me.mBackFlashColor2(idxTo) = Me.mBackFlashColor2(idxFrom)
        Me.mSoundKind(idxTo) = Me.mSoundKind(idxFrom)
        Me.mSoundLocation(idxTo) = Me.mSoundLocation(idxFrom)
        Me.mBoxTitle(idxTo) = Me.mBoxTitle(idxFrom)
        Me.mBoxBackColor(idxTo) = Me.mBoxBackColor(idxFrom)
        Me.mBoxForeColor(idxTo) = Me.mBoxForeColor(idxFrom)
    End Sub

    ''' <summary>
    ''' Returns intNull for a value equal to intNull, a negative value or one above 255. For
    ''' example, "300" falls back to the default and "12" gives 12.
    ''' </summary>
    Private Function getByte(ByRef objValue As Object, ByVal intNull As Byte) As Byte
        Dim intValue As Integer = getInteger(objValue, intNull)
        If intValue = intNull Then
            getByte = intNull
        ElseIf intValue < 0 Then
            getByte = intNull
        ElseIf intValue > Byte.MaxValue Then
            getByte = intNull
        Else
            getByte = CByte(intValue)
        End If
    End Function

    ''' <summary>
    ''' DBNull and text that cannot be parsed both give intNull. The reset after a failed TryParse
    ''' is needed because a failed TryParse leaves 0 in intValue rather than the default.
    ''' </summary>
    Private Function getInteger(ByRef objValue As Object, ByVal intNull As Integer) As Integer
        If IsDBNull(objValue) Then
            getInteger = intNull
        Else
            Dim intValue As Integer = intNull
            ' AppGlobal.Format parses the text when it is set, and Integer.TryParse is used when
            ' it is Nothing.
            If AppGlobal.Format Is Nothing Then
                If Integer.TryParse(objValue.ToString, intValue) = False Then intValue = intNull
            Else
                If AppGlobal.Format.TryParseInteger(objValue.ToString, intValue) = False Then intValue = intNull
            End If
            getInteger = intValue
        End If
    End Function

    ''' <summary>
    ''' Unlike inputColorValue, which clamps, a value outside 0 to &amp;HFFFFFF read from the table
    ''' falls back to the default. A value equal to the default, such as Integer.MinValue, is
    ''' returned unchanged.
    ''' </summary>
    Private Function getIntegerColor(ByRef objValue As Object, ByRef intDefault As Integer) As Integer
        Dim intValue As Integer = getInteger(objValue, intDefault)
        If intValue <> intDefault Then
            If intValue < 0 Then
                intValue = intDefault
            ElseIf intValue > &HFFFFFF Then
                intValue = intDefault
            End If
        End If
        getIntegerColor = intValue
    End Function

    Private Function getIntegerIconKind(ByRef objValue As Object, ByRef intDefault As MessageIconKind) As MessageIconKind
        Dim intValue As Integer = getInteger(objValue, intDefault)
        Try
            ' The Byte conversion throws for values outside 0 to 255, which sends them to the
            ' default. Converting a byte to the enum does not check that it names a member.
            Return CType(CType(intValue, Byte), MessageIconKind)
        Catch ex As Exception
            Return intDefault
        End Try
    End Function

    Private Function getIntegerShowKind(ByRef objValue As Object, ByRef intDefault As MessageShowKind) As MessageShowKind
        Dim intValue As Integer = getInteger(objValue, intDefault)
        Try
            Return CType(CType(intValue, Byte), MessageShowKind)
        Catch ex As Exception
            Return intDefault
        End Try
    End Function

    Private Function getIntegerSoundKind(ByRef objValue As Object, ByRef intDefault As SoundKind) As SoundKind
        Dim intValue As Integer = getInteger(objValue, intDefault)
        Try
            ' Unlike the icon and show kind helpers, there is no Byte step here, so the integer
            ' goes straight to the enum.
            Return CType(intValue, SoundKind)
        Catch ex As Exception
            Return intDefault
        End Try
    End Function

    ''' <summary>
    ''' Values outside the Short range, or equal to the default, give the default, and anything else
    ''' converts exactly.
    ''' </summary>
    Private Function getShort(ByRef objValue As Object, ByVal intNull As Short) As Short
        Dim intValue As Integer = getInteger(objValue, intNull)
        If intValue = intNull Then
            getShort = intNull
        ElseIf intValue < Short.MinValue Then
            getShort = intNull
        ElseIf intValue > Short.MaxValue Then
            getShort = intNull
        Else
            getShort = CShort(intValue)
        End If
    End Function

    ''' <summary>
    ''' DBNull gives strNull, while a String is returned as it is. Any other type fails the
    ''' DirectCast and falls back to its ToString text.
    ''' </summary>
    Private Function getString(ByRef objValue As Object, ByVal strNull As String) As String
        If IsDBNull(objValue) Then
            getString = strNull
        Else
            Try
                Return DirectCast(objValue, String)
            Catch exp As Exception
                Return objValue.ToString
            End Try
        End If
    End Function

    ''' <summary>
    ''' Negative input becomes Integer.MinValue and other input is capped at &amp;HFFFFFF. For
    ''' example, -5 gives Integer.MinValue and &amp;H1000000 gives &amp;HFFFFFF. The Math.Max call
    ''' never changes a value that has already passed the negative test.
    ''' </summary>
    Private Function inputColorValue(ByVal value As Integer) As Integer
        If value < 0 Then
            value = Integer.MinValue
        Else
            value = Math.Max(&H0, value)
            value = Math.Min(&HFFFFFF, value)
        End If
        Return value
    End Function

End Class
