Imports System.Data.SqlClient
Imports System.Data.Common

''' <summary>
'''   ユーザー情報クラス
''' </summary>
''' <remarks></remarks>
Public Class UserAccount

    '--- DB関連定数 ----------------------------------------------------------
    Public Const USERPLACECODE As String = "UserPlaceCode"                     ' ユーザーの所属する場所コード
    ''' <summary>
    ''' Each of these key strings is a key in the Dictionary(Of String, Object) that Login returns.
    ''' A caller has to look values up by exactly these strings, so changing one changes what
    ''' callers must pass.
    ''' </summary>
    Public Const USERPLACENAME As String = "UserPlaceName"                     ' ユーザーの所属する場所名
    Public Const USERAREACODE As String = "UserAreaCode"                       ' ユーザーの所属するエリアコード
    Public Const USERAREANAME As String = "UserAreaName"                       ' ユーザーの所属するエリア名
    ''' <summary>
    ''' Under these two keys Login stores a pair of arrays, one of codes and one of names. In the
    ''' database path both are String arrays filled row by row in step, so index i of the code array
    ''' belongs with index i of the name array.
    ''' </summary>
    Public Const USERVOTEPLACECODE As String = "UserVotePlaceCode"             ' ユーザーが閲覧可能なエリア内の投票場所コード
    Public Const USERVOTEPLACENAME As String = "UserVotePlaceName"             ' ユーザーが閲覧可能なエリア内の投票場所名
    '--- ユーザーレベル定数 --------------------------------------------------
    Public Const LEVEL_GUESTUSER As Integer = 0        ' ゲストユーザー
    ''' <summary>
    ''' Levels are only ever compared with &gt;=, so each tier includes every higher one. A
    ''' level-255 user passes IsGuestUser, IsPowerUser, IsMaster and IsAdministrator. The checks
    ''' only nest while these numbers stay in ascending order.
    ''' </summary>
    Public Const LEVEL_POWERUSER As Integer = 50       ' パワーユーザー
    Public Const LEVEL_MASTER As Integer = 90          ' マスターユーザー
    Public Const LEVEL_ADMINISTRATOR As Integer = 255  ' 管理者ユーザー

    '--- 機能設定定数 --------------------------------------------------------
    Private Const CONTENTS_INDEX_GUESTUSER As Integer = 100
    ''' <summary>
    ''' IsEnabled uses these bases as the starts of its ranges: 100 to 399 is guest, 400 to 599 is
    ''' power, and 600 and above is master. clearValues builds each function index as base plus
    ''' offset, so an offset must keep the sum below the next base to stay in its tier. For example,
    ''' 100 + 201 = 301 is still below 400.
    ''' </summary>
    Private Const CONTENTS_INDEX_POWERUSER As Integer = 400
    Private Const CONTENTS_INDEX_MASTER As Integer = 600

    '--- 機能設定定数 --------------------------------------------------------
    Private Const RESTRICT_NONE As Integer = &H0      ' 制限なし
    ''' <summary>
    ''' getRestrictContentsFunction interprets only RESTRICT_NONE (0) and RESTRICT_ALL (1). There a
    ''' stored 1 makes IsEnabled return True and a stored 0 makes it return False. Any other stored
    ''' value also yields False.
    ''' </summary>
    Private Const RESTRICT_ALL As Integer = &H1       ' 制限あり
    Private Const RESTRICT_SEARCH As Integer = &H2    ' 検索制限
    Private Const RESTRICT_ACCEPT As Integer = &H4    ' 受付制限
    Private Const RESTRICT_CANCEL As Integer = &H8    ' 取消制限

    '--- セキュリティ用固定ユーザー・固定グループ（保留）----------------------
    Private Const FIX_USER_00_ID As String = "634"
    Private Const FIX_USER_00_PASSWORD As String = ""
    Private Const FIX_USER_01_ID As String = "plans1"
    Private Const FIX_USER_01_PASSWORD As String = ""
    Private Const FIX_USER_SEARCH_ONLY_ID As String = "147"
    Private Const FIX_USER_SEARCH_ONLY_PASSWORD As String = ""
    ''' <summary>
    ''' A fixed-account login is given FIX_GROUP_ID as its group, and IsFixGroup compares against
    ''' it. The place code, place name and area code below fill the returned dictionary for those
    ''' logins instead of database values.
    ''' </summary>
    Private Const FIX_GROUP_ID As String = "Initializer"
    Private Const FIX_PLACE_CODE As String = "MSS"
    Private Const FIX_PLACE_NAME As String = "運用保守"
    Private Const FIX_AREA_CODE As String = "000"
    Private Const FIX_AREA_NAME As String = ""

    '--- 個人・組織関連固定値（保留）------------------------------------------
    Private Const FIX_USER_PERSONAL_CODE As String = ""
    Private Const FIX_USER_PERSONAL_NAME As String = ""
    Private Const FIX_USER_ORGANIZATION_CODE As String = ""
    Private Const FIX_USER_ORGANIZATION_NAME As String = ""
    Private Const FIX_USER_POST_CODE As String = ""
    Private Const FIX_USER_POST_NAME As String = ""
    ''' <summary>
    ''' These are parallel arrays: position n of FIX_USER_PASSWORD is the password for position n of
    ''' FIX_USER_ID. Login walks both with the same index, so a new fixed account must be added to
    ''' both at the same position.
    ''' </summary>
    Private FIX_USER_ID() As String = New String() {FIX_USER_00_ID, FIX_USER_01_ID, FIX_USER_SEARCH_ONLY_ID}
    Private FIX_USER_PASSWORD() As String = New String() {FIX_USER_00_PASSWORD, FIX_USER_01_PASSWORD, FIX_USER_SEARCH_ONLY_PASSWORD}

    '--- 内部変数 ------------------------------------------------------------
    Private mUserID As String = Nothing
    Private mUserPersonalCode As String = Nothing
    Private mUserPersonalName As String = Nothing
    Private mUserOrganizationCode As String = Nothing
    Private mUserOrganizationName As String = Nothing
    Private mUserPostCode As String = Nothing
    Private mUserPostName As String = Nothing
    Private mGroupID As String = Nothing
    ''' <summary>
    ''' With the default level of 0, a new or logged-out instance still passes IsGuestUser, because
    ''' that check is level &gt;= 0.
    ''' </summary>
    Private mLevel As Integer = UserAccount.LEVEL_GUESTUSER

    ''' <summary>
    ''' Each value array is paired with an Index array of equal length. Element i of the value array
    ''' holds the setting for the function number stored in element i of the Index array.
    ''' clearValues allocates both arrays the first time and reuses them afterwards.
    ''' </summary>
    Private mRestrictGuestUser() As Integer = Nothing
    Private mRestrictGuestUserIndex() As Integer = Nothing
    Private mRestrictPowerUser() As Integer = Nothing
    Private mRestrictPowerUserIndex() As Integer = Nothing
    ''' <summary>
    ''' Unlike the guest and power arrays, the master settings are Booleans. IsEnabled reads them
    ''' directly, so True means permitted, instead of passing them through
    ''' getRestrictContentsFunction.
    ''' </summary>
    Private mRestrictMaster() As Boolean = Nothing
    Private mRestrictMasterIndex() As Integer = Nothing
    Private mRestrictPrint() As Integer = Nothing

    ''' <summary>
    ''' getGroupTable caches its last result here. groupInsert takes a parameter with the same name,
    ''' which shadows this field inside that method.
    ''' </summary>
    Private groupTable As DataTable = Nothing

    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     クラス初期化
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' The constructor must run clearValues because it allocates the restriction and index
        ' arrays. Without it, IsEnabled and the array properties would meet Nothing.
        clearValues()

    End Sub

#Region "プロパティ"
    '''--------------------------------------------------------------------------
    ''' <summary>ユーザーレベル（読み取り専用）</summary>
    Public ReadOnly Property Level() As Integer
        Get
            ' Only Login assigns this value; clearValues, and therefore Logout, resets it to
            ' LEVEL_GUESTUSER.
            Return Me.mLevel
        End Get
    End Property
    '''--------------------------------------------------------------------------
    ''' <summary>グループID（読み取り専用）</summary>
    Public ReadOnly Property GroupID() As String
        Get
            Return Me.mGroupID
        End Get
    End Property
    '''--------------------------------------------------------------------------
    ''' <summary>ユーザーID（読み取り専用）</summary>
    Public ReadOnly Property UserID() As String
        Get
            Return Me.mUserID
        End Get
    End Property
    '''--------------------------------------------------------------------------
    ''' <summary>ユーザー組織コード（読み取り専用）</summary>
    Public ReadOnly Property UserOrganizationCode() As String
        Get
            Return Me.mUserOrganizationCode
        End Get
    End Property
    '''--------------------------------------------------------------------------
    ''' <summary>ユーザー組織名（読み取り専用）</summary>
    Public ReadOnly Property UserOrganizationName() As String
        Get
            Return Me.mUserOrganizationName
        End Get
    End Property
    '''--------------------------------------------------------------------------
    ''' <summary>ユーザー個人コード（読み取り専用）</summary>
    Public ReadOnly Property UserPersonalCode() As String
        Get
            Return Me.mUserPersonalCode
        End Get
    End Property
    '''--------------------------------------------------------------------------
    ''' <summary>ユーザー個人名（読み取り専用）</summary>
    Public ReadOnly Property UserPersonalName() As String
        Get
            Return Me.mUserPersonalName
        End Get
    End Property
    '''--------------------------------------------------------------------------
    ''' <summary>ユーザー役職コード（読み取り専用）</summary>
    Public ReadOnly Property UserPostCode() As String
        Get
            Return Me.mUserPostCode
        End Get
    End Property
    '''--------------------------------------------------------------------------
    ''' <summary>ユーザー役職名（読み取り専用）</summary>
    Public ReadOnly Property UserPostName() As String
        Get
            Return Me.mUserPostName
        End Get
    End Property
    '''--------------------------------------------------------------------------
    ''' <summary>O機能日本語ゲストユーザーへの制限</summary>
    Public ReadOnly Property RestrictGuestUser() As Integer()
        Get
            ' The property hands back the live array reference, not a copy. A caller writing into
            ' it changes what IsEnabled sees until the next Login or Logout refills the array.
            Return Me.mRestrictGuestUser
        End Get
    End Property
    '''--------------------------------------------------------------------------
    ''' <summary>O機能日本語ゲストユーザーへの制限機能のインデックス</summary>
    Public ReadOnly Property RestrictGuestUserIndex() As Integer()
        Get
            ' These are function numbers in the 100 to 399 range, laid out in the same positions
            ' as the RestrictGuestUser values.
            Return Me.mRestrictGuestUserIndex
        End Get
    End Property
    '''--------------------------------------------------------------------------
    ''' <summary>O機能日本語パワーユーザーへの制限</summary>
    Public ReadOnly Property RestrictPowerUser() As Integer()
        Get
            Return Me.mRestrictPowerUser
        End Get
    End Property
    '''--------------------------------------------------------------------------
    ''' <summary>O機能日本語パワーユーザーへの制限機能のインデックス</summary>
    Public ReadOnly Property RestrictPowerUserIndex() As Integer()
        Get
            Return Me.mRestrictPowerUserIndex
        End Get
    End Property
    '''--------------------------------------------------------------------------
    ''' <summary>O機能日本語マスターユーザーへの制限</summary>
    Public ReadOnly Property RestrictMaster() As Boolean()
        Get
            ' There is one Boolean per master function, matched by position to
            ' RestrictMasterIndex. True means the function is permitted.
            Return Me.mRestrictMaster
        End Get
    End Property
    '''--------------------------------------------------------------------------
    ''' <summary>O機能日本語マスターユーザーへの制限機能のインデックス</summary>
    Public ReadOnly Property RestrictMasterIndex() As Integer()
        Get
            Return Me.mRestrictMasterIndex
        End Get
    End Property
    '''--------------------------------------------------------------------------
    ''' <summary>印刷物出力制限</summary>
    Public ReadOnly Property RestrictPrint() As Integer()
        Get
            ' The array has a single element for the voter list. setRestrictValues fills it from
            ' the R帳票 column for users at power level and above.
            Return Me.mRestrictPrint
        End Get
    End Property
#End Region

#Region "メソッド"
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     ユーザーID・パスワードチェック
    ''' </summary>
    ''' <param name="strUserID">チェックを行なうユーザーID</param>
    ''' <param name="strPassword">チェックを行なうパスワード</param>
    ''' <param name="dbOperate">DB接続用クラス</param>
    ''' <param name="intLevel">
    '''     チェックを行なうユーザーレベル
    '''     (LEVEL_GUESTUSER,LEVEL_POWERUSER,LEVEL_ADMINISTRATORのいずれか）
    ''' </param>
    ''' <returns>Boolean(チェック完了時 True)</returns>
    ''' <remarks></remarks>
    Public Function CheckUser(ByRef strUserID As String, _
                              ByRef strPassword As String, _
                              ByRef dbOperate As Database, _
                              ByRef intLevel As Integer) As Boolean

        '--- 初期値設定 ------------------------------------------------------
        Dim errException As MessageDialogErrorException = Nothing
        ' bolReturn starts as True, but every branch of the Try and both handlers assign it before
        ' it is returned.
        Dim bolReturn As Boolean = True
        Dim strSQL As String = Nothing
        Dim parameterUserID(0) As System.Data.SqlClient.SqlParameter
        Dim datTable As DataTable = Nothing

        '--- 固定ユーザーIDチェック ------------------------------------------
        If strUserID.Equals(UserAccount.FIX_USER_00_ID) And strPassword.Equals(UserAccount.FIX_USER_00_PASSWORD) Then
            Return True
        ElseIf strUserID.Equals(UserAccount.FIX_USER_01_ID) And strPassword.Equals(UserAccount.FIX_USER_01_PASSWORD) Then
            Return True
        ElseIf strUserID.Equals(UserAccount.FIX_USER_SEARCH_ONLY_ID) And strPassword.Equals(UserAccount.FIX_USER_SEARCH_ONLY_PASSWORD) Then
            Return True
        End If

        '--- 引数チェック ----------------------------------------------------
        If dbOperate Is Nothing Then
            ' This is thrown outside the Try block, so the caller receives it unwrapped.
            Throw New ExceptionCommon("データベース接続用クラスが準備されていません。")
        End If
        If Not dbOperate.IsCreated() Then
            Throw New ExceptionCommon("データベース接続が行われていません。")
        End If


        '--- DBからのユーザー情報取得処理 ------------------------------------
        Try
            ' The user row is joined to its group row through c_ad = グループ. The level therefore
            ' comes from the group, and every user in one group shares that level. Login filters
            ' user rows with the same c_id and c_key conditions.
            strSQL = "SELECT s.[c_data] AS ID,s.[c_swk] AS パスワード,g.[レベル] FROM [SENCOM] s " & _
                            "INNER JOIN [グループ情報] g ON s.[c_ad]=g.[グループ]"
            strSQL = strSQL & " WHERE s.c_id = 'W8' AND s.c_key = 0 AND s.[c_data]=@param1;"
            ' The user ID travels as an SQL parameter, so its text is never concatenated into the
            ' statement.
            parameterUserID(0) = New System.Data.SqlClient.SqlParameter( _
                  "@param1", _
                  strUserID)
            datTable = dbOperate.GetDataTableParam(strSQL, parameterUserID)

            '----- ユーザー検索 ------------------------------------------------
            Dim intRecordNumber As Integer = -1
            Dim i As Integer
            ' The loop checks each returned ID again with String.Equals, which is ordinal and
            ' case-sensitive. A row the database matched only because its comparison ignores case
            ' or trailing spaces is therefore skipped. The first exact match wins.
            For i = 0 To datTable.Rows.Count - 1
                If DirectCast(datTable.Rows(i).Item("ID"), String).Equals(strUserID) Then
                    intRecordNumber = i
                    Exit For
                End If
            Next

            '----- ユーザーチェック --------------------------------------------
            Dim intLevelDb As Byte
            If intRecordNumber < 0 Then
                'ユーザー0件
                bolReturn = False
            ElseIf Not DirectCast(datTable.Rows(intRecordNumber).Item("パスワード"), String).Equals(strPassword) Then
                'ユーザーパスワード不一致
                bolReturn = False
            Else
                'ユーザーレベルチェック
                intLevelDb = CByte(datTable.Rows(intRecordNumber).Item("レベル"))
                bolReturn = (intLevelDb >= intLevel)
            End If

        Catch ex As MessageDialogErrorException
            '--- 端末台帳に関するエラーの場合  --------------------------------
            errException = ex
            bolReturn = False

        Catch ex As Exception
            '--- DB接続エラーの場合   -----------------------------------------
            errException = New ExceptionDbSelect( _
                ex.Message, _
                ex)
            bolReturn = False

        End Try

        '--- 解放処理 --------------------------------------------------------
        If Not datTable Is Nothing Then
            ' The table is disposed before any rethrow, so the error path releases it too.
            datTable.Dispose() : datTable = Nothing
        End If

        If Not errException Is Nothing Then
            ' Errors always end as exceptions. A False return therefore means only that the user
            ' is unknown, the password differs, or the level is too low.
            Throw errException
        End If

        Return bolReturn

    End Function
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     管理者ユーザーの判定
    ''' </summary>
    ''' <returns>Boolean(管理者ユーザーである場合 True)</returns>
    ''' <remarks></remarks>
    Public Function IsAdministrator() As Boolean

        ' A level read through Login's CInt can exceed 255. The >= comparison counts any such
        ' value as administrator as well.
        Return (Me.mLevel >= UserAccount.LEVEL_ADMINISTRATOR)

    End Function
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     機能実行可否の判定
    ''' </summary>
    ''' <param name="intTargetIndex">検出を行なう機能インデックス</param>
    ''' <returns>Boolean(true:実行可 / false:実行不可)</returns>
    ''' <remarks>
    '''     管理者については全てtrueが返される
    '''     </remarks>
    Public Function IsEnabled(ByRef intTargetIndex As Integer) As Boolean

        ' This overload passes UserAccountFunction.ALL. In the lookup shown, the outcome is
        ' decided by the function index and the stored value.
        Return Me.IsEnabled(intTargetIndex, UserAccountFunction.ALL)

    End Function
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     機能実行可否の判定
    ''' </summary>
    ''' <param name="intTargetIndex">検出を行なう機能インデックス</param>
    ''' <param name="enmFunction">検出を行なう機能</param>
    ''' <returns>Boolean(true:実行可 / false:実行不可)</returns>
    ''' <remarks>
    '''     管理者については全てtrueが返される
    '''     </remarks>
    Public Function IsEnabled(ByRef intTargetIndex As Integer, _
                              ByRef enmFunction As UserAccountFunction) As Boolean
        Dim bolReturn As Boolean = False
        Dim intIndex As Integer

        ' The Select Case ranges are tested from top to bottom. For example, 702 takes the first
        ' case, 405 the second, 150 the third and 50 the fourth. A negative index matches no case
        ' and returns the initial False.
        Select Case intTargetIndex
            '機能制限
            Case CONTENTS_INDEX_MASTER To Integer.MaxValue
                ' The tier check comes first, so a user below master level gets False whatever the
                ' flags say. If no entry in mRestrictMasterIndex equals the index (for example
                ' 605), the IsMaster result stands, so unknown master indexes are allowed for
                ' masters.
                bolReturn = Me.IsMaster()
                If bolReturn Then
                    For intIndex = 0 To (Me.mRestrictMaster.Length - 1)
                        If mRestrictMasterIndex(intIndex) = intTargetIndex Then
                            bolReturn = mRestrictMaster(intIndex)
                            Exit For
                        End If
                    Next
                End If
            ' In this range, an index missing from mRestrictPowerUserIndex (for example 405) gives
            ' False even for an administrator. getRestrictContentsFunction starts from False and
            ' only a matched entry can change it.
            Case CONTENTS_INDEX_POWERUSER To CONTENTS_INDEX_MASTER - 1
                bolReturn = Me.IsPowerUser()
                If bolReturn Then
                    bolReturn = Me.getRestrictContentsFunction(intTargetIndex, enmFunction, Me.mRestrictPowerUserIndex, Me.mRestrictPowerUser)
                End If
            ' Guest indexes follow the same rule as the power range: a known index with a stored 1
            ' is allowed, and anything else is refused.
            Case CONTENTS_INDEX_GUESTUSER To CONTENTS_INDEX_POWERUSER - 1
                bolReturn = Me.IsGuestUser()
                If bolReturn Then
                    bolReturn = Me.getRestrictContentsFunction(intTargetIndex, enmFunction, Me.mRestrictGuestUserIndex, Me.mRestrictGuestUser)
                End If
            ' Indexes 0 to 99 have no flag table, so only the master level decides them.
            Case Is >= 0
                bolReturn = Me.IsMaster()

        End Select

        Return bolReturn

    End Function
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     固定グループ判定
    ''' </summary>
    ''' <param name="strUserID">チェックするユーザーID</param>
    ''' <returns>Boolean(true:固定グループ / false:非固定グループ)</returns>
    ''' <remarks>
    '''     </remarks>
    Public Function IsFixUserID(ByRef strUserID As String) As Boolean
        Dim bolReturn As Boolean = False
        Dim intCount As Integer
        ' StrConv with Narrow turns full-width characters into half-width ones before trimming and
        ' upper-casing, so " ａｂｃ " becomes "ABC". Login and CheckUser compare IDs exactly, so only
        ' this method tolerates differences in width, case or surrounding spaces.
        Dim strTargetID = StrConv(strUserID, VbStrConv.Narrow).Trim.ToUpper()

        ' bolReturn is overwritten on each pass and the loop stops at the first match, so the
        ' method returns True only when some fixed ID matches.
        If Not Me.FIX_USER_ID Is Nothing Then
            For intCount = 0 To Me.FIX_USER_ID.Length - 1
                bolReturn = strTargetID.Equals(StrConv(FIX_USER_ID(intCount), VbStrConv.Narrow).Trim.ToUpper())
                If bolReturn Then
                    Exit For
                End If
            Next
        End If

        Return bolReturn

    End Function
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     固定グループ判定
    ''' </summary>
    ''' <param name="strGroup">チェックするグループ</param>
    ''' <returns>Boolean(true:固定グループ / false:非固定グループ)</returns>
    ''' <remarks>
    '''     </remarks>
    Public Function IsFixGroup(ByRef strGroup As String) As Boolean

        ' Both sides receive the same width, trim and case normalization as in IsFixUserID before
        ' the comparison.
        Return StrConv(strGroup, VbStrConv.Narrow).Trim.ToUpper().Equals(StrConv(UserAccount.FIX_GROUP_ID, VbStrConv.Narrow).Trim.ToUpper())

    End Function
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     ゲストユーザーの判定
    ''' </summary>
    ''' <returns>Boolean(ゲストユーザーユーザーである場合 True)</returns>
    ''' <remarks>
    '''     管理者はゲストユーザーであると見なされる
    ''' </remarks>
    Public Function IsGuestUser() As Boolean

        ' Any level of zero or more passes, so every higher tier counts as a guest too. Only a
        ' negative level fails.
        Return (Me.mLevel >= UserAccount.LEVEL_GUESTUSER)

    End Function
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     マスターユーザーの判定
    ''' </summary>
    ''' <returns>Boolean(マスターユーザーである場合 True)</returns>
    ''' <remarks>
    '''     管理者はマスターユーザーであると見なされる
    ''' </remarks>
    Public Function IsMaster() As Boolean

        Return (Me.mLevel >= UserAccount.LEVEL_MASTER)

    End Function
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     パワーユーザーの判定
    ''' </summary>
    ''' <returns>Boolean(パワーユーザーである場合 True)</returns>
    ''' <remarks>
    '''     管理者はパワーユーザーであると見なされる
    ''' </remarks>
    Public Function IsPowerUser() As Boolean

        Return (Me.mLevel >= UserAccount.LEVEL_POWERUSER)

    End Function
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     検索専用判定
    ''' </summary>
    ''' <returns>Boolean(検索専用ユーザーである場合 True)</returns>
    ''' <remarks>
    '''     検索制限ユーザーである場合 True
    ''' </remarks>
    Public Function IsSearchOnly() As Boolean

        ' The comparison is exact, and mUserID is String.Empty (never Nothing) after clearValues.
        ' Calling this before any login therefore returns False instead of throwing.
        Return Me.mUserID.Equals(UserAccount.FIX_USER_SEARCH_ONLY_ID)

    End Function
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     ユーザーログイン
    ''' </summary>
    ''' <param name="strUserID">ログインユーザーID</param>
    ''' <param name="strPassword">ログインパスワード</param>
    ''' <param name="dbOperate">DB接続用クラス</param>
    ''' <param name="bolPasswordOmit">パスワード省略判定： True=省略、False=省略しない</param>
    ''' <returns>Dictionary(ログインユーザーの各種情報）</returns>
    ''' <remarks>
    '''     共通DBにアクセスを行い、ユーザーレベル、制限情報の読み込みを行う
    '''     </remarks>
    Public Function Login(ByRef strUserID As String, _
                          ByRef strPassword As String, _
                          ByRef dbOperate As Database, _
                          ByRef bolPasswordOmit As Boolean) As Dictionary(Of String, Object)

        ' Logout runs first, so a failed login never leaves the previous user's ID, level or
        ' restrictions in place.
        Call Me.Logout()

        Dim dicReturn As New Dictionary(Of String, Object)

        '--- 固定ユーザーID処理 ----------------------------------------------
        Dim intRecord As Integer
        ' The fixed IDs are tried first by exact match. A fixed ID with a wrong password throws
        ' immediately and never reaches the database lookup, even if the database holds a row with
        ' the same ID.
        For intRecord = 0 To Me.FIX_USER_ID.Length - 1
            If strUserID.Equals(Me.FIX_USER_ID(intRecord)) Then
                '固定ユーザーID発見時の処理
                If strPassword.Equals(Me.FIX_USER_PASSWORD(intRecord)) Then
                    '固定パスワードチェック
                    mUserID = Me.FIX_USER_ID(intRecord)         'ユーザーID
                    mUserPersonalCode = ""
                    mUserPersonalName = ""
                    mUserOrganizationCode = ""
                    mUserOrganizationName = ""
                    mUserPostCode = ""
                    mUserPostName = ""
                    dicReturn.Add(UserAccount.USERPLACECODE, UserAccount.FIX_PLACE_CODE)                       ' ユーザーの所属する場所コード
                    dicReturn.Add(UserAccount.USERPLACENAME, UserAccount.FIX_PLACE_NAME)                       ' ユーザーの所属する場所名
                    dicReturn.Add(UserAccount.USERAREACODE, UserAccount.FIX_AREA_CODE)                         ' ユーザーの所属するエリアコード
                    dicReturn.Add(UserAccount.USERAREANAME, String.Empty)                                      ' ユーザーの所属するエリア名

                    ' GetAllPollsInfo reports success through its return value and fills the error
                    ' argument on failure. This block is outside any Try, so the error goes
                    ' straight to the caller without the Logout and connection cleanup used
                    ' further down.
                    Dim conUser As New ConstituencyUser
                    Dim errExceptionFix As ExceptionCommon = Nothing
                    If conUser.GetAllPollsInfo(True, errExceptionFix) Then
                        '投票場情報をセットする
                        dicReturn.Add(UserAccount.USERVOTEPLACECODE, conUser.ArrAllPollsCode)              '閲覧可能なエリア内の投票場所コード
                        dicReturn.Add(UserAccount.USERVOTEPLACENAME, conUser.ArrAllPollsName)              '閲覧可能なエリア内の投票場所名
                    Else
                        Throw errExceptionFix
                    End If

                    ' Level 255 with a Nothing row makes setRestrictValues keep every tier
                    ' default. Every guest, power, print and master entry ends up enabled.
                    mGroupID = UserAccount.FIX_GROUP_ID         'ユーザーグループ
                    mLevel = UserAccount.LEVEL_ADMINISTRATOR    'ユーザーレベル設定
                    Me.setRestrictValues(mLevel, Nothing)
                Else
                    Throw New ExceptionCommon("パスワードが違います。")
                End If
                ' Once an ID matches, the method returns here, so at most one fixed entry is
                ' processed.
                Return dicReturn
            End If
        Next

        '--- ログイン前処理 --------------------------------------------------
        If dbOperate Is Nothing Then
            ' When there is no database object and the ID is not a fixed one, the caller is told
            ' the user is not registered rather than that the connection is missing.
            Throw New ExceptionCommon("指定されたユーザーIDは登録されていません。")
        End If

        '--- DB処理 ----------------------------------------------------------
        Dim bolConnect As Boolean = dbOperate.IsCreated()
        If Not bolConnect Then
            Try
                dbOperate.CreatConnection(-1)
            Catch ex As ExceptionDbConnect
                Throw
            End Try
        End If

        Dim errException As MessageDialogErrorException = Nothing
        Dim strSql As String = Nothing
        Dim parameterUserID(0) As System.Data.SqlClient.SqlParameter
        Dim datTable As DataTable = Nothing
        Dim bolReturn As Boolean = True
        ' A user area code equal to "*" selects the all-areas path in the loop below.
        Dim strInquiry As String = "*"

        '--- ユーザー区分から情報読み込み ------------------------------------
        '----- SQL設定 -----------------------------------------------------
        strSql = "SELECT s.[c_data] AS ID,s.[c_swk] AS パスワード,g.* FROM [SENCOM] s " & _
                        "INNER JOIN [グループ情報] g ON s.[c_ad]=g.[グループ]"
        strSql = strSql & " WHERE s.c_id = 'W8' AND s.c_key = 0 AND s.c_data=@param1;"

        '----- パラメータ ----------------------------------------------
        parameterUserID(0) = New System.Data.SqlClient.SqlParameter( _
              "@param1", _
              strUserID)

        Try
            datTable = dbOperate.GetDataTableParam(strSql, parameterUserID)

            '----- ユーザー検索 ------------------------------------------------
            Dim intRecordNumber As Integer = -1
            Dim i As Integer
            ' As in CheckUser, IDs are compared again exactly, and the first row that matches is
            ' used.
            For i = 0 To datTable.Rows.Count - 1
                If DirectCast(datTable.Rows(i).Item("ID"), String).Equals(strUserID) Then
                    intRecordNumber = i
                    Exit For
                End If
            Next

            '----- ユーザーチェック --------------------------------------------
            If intRecordNumber < 0 Then
                'ユーザー0件
                errException = New ExceptionCommon("指定されたユーザーIDは登録されていません。")
            ElseIf Not bolPasswordOmit And Not DirectCast(datTable.Rows(intRecordNumber).Item("パスワード"), String).Equals(strPassword) Then
                'ユーザーパスワード不一致
                errException = New ExceptionCommon("パスワードが違います。")
            Else
                ' User state is set before the place and area queries run. If those queries fail,
                ' the error path calls Logout and clears it again.
                mUserID = strUserID                                                 'ユーザーID
                mGroupID = DirectCast(datTable.Rows(intRecordNumber).Item("グループ"), String)    'ユーザーグループ
                ' CInt is used here while CheckUser uses CByte, so Login accepts group levels
                ' above 255.
                mLevel = CInt(datTable.Rows(intRecordNumber).Item("レベル"))        'ユーザーレベル設定
                Me.setRestrictValues(mLevel, datTable.Rows(intRecordNumber))

                '--- 場所・エリア情報設定 ----------------------------------------
                '----- 場所・エリア取得ＳＱＬ設定 ------------------------
                strSql = "SELECT ユーザー.c_data AS ID,ユーザー.c_ad1 AS ユーザーエリアコード"
                strSql = strSql & ",場所.c_skey AS 場所コード,場所.c_data AS 場所名"
                strSql = strSql & ",エリア.c_skey AS エリアコード,エリア.c_data AS エリア名"
                strSql = strSql & " FROM SENCOM AS ユーザー"
                strSql = strSql & " LEFT JOIN SENCOM AS 場所 ON ユーザー.c_ad2 = 場所.c_skey"
                strSql = strSql & " ,SENCOM AS エリア"
                strSql = strSql & " WHERE ユーザー.c_id = 'W8' AND ユーザー.c_key = '0'"
                strSql = strSql & " AND 場所.c_id = 'W8' AND 場所.c_key = '1'"
                strSql = strSql & " AND エリア.c_id = 'W8' AND エリア.c_key = '2'"
                strSql = strSql & " AND ユーザー.c_data = @param1"

                '----- パラメータ ----------------------------------------
                Dim parameterUserAreaPlaceUserID(0) As System.Data.SqlClient.SqlParameter
                parameterUserAreaPlaceUserID(0) = New System.Data.SqlClient.SqlParameter( _
                      "@param1", _
                      strUserID)
                Dim dtUserAreaPlaceTable As DataTable = New DataTable

                dtUserAreaPlaceTable = dbOperate.GetDataTableParam(strSql, parameterUserAreaPlaceUserID)
                Dim strUserArea As String = String.Empty
                Dim strArea As String = String.Empty
                Dim i2 As Integer = 0

                '場所・エリアデータが存在する場合
                If dtUserAreaPlaceTable.Rows.Count > 0 Then
                    ' The user's area code is read from the first row only. Every row repeats it,
                    ' because all rows come from the same user row.
                    strUserArea = Me.getDBString(dtUserAreaPlaceTable.Rows(0).Item("ユーザーエリアコード"))                      'ユーザーエリアコード
                    For i = 0 To dtUserAreaPlaceTable.Rows.Count - 1
                        strArea = Me.getDBString(dtUserAreaPlaceTable.Rows(i).Item("エリアコード"))

                        '----- ユーザーエリアコード＝エリアコード最初の項目を対象とする --------
                        If strUserArea.Equals(strArea) AndAlso strUserArea <> strInquiry Then
                            dicReturn.Add(UserAccount.USERPLACECODE, Me.getDBString(dtUserAreaPlaceTable.Rows(i).Item("場所コード")))       ' ユーザーの所属する場所コード
                            dicReturn.Add(UserAccount.USERPLACENAME, Me.getDBString(dtUserAreaPlaceTable.Rows(i).Item("場所名")))           ' ユーザーの所属する場所名
                            dicReturn.Add(UserAccount.USERAREACODE, strUserArea)                                                           ' ユーザーの所属するエリアコード
                            dicReturn.Add(UserAccount.USERAREANAME, Me.getDBString(dtUserAreaPlaceTable.Rows(i).Item("エリア名")))         ' ユーザーの所属するエリア名

                            Exit For

                        ElseIf strUserArea.Equals(strInquiry) Then
                            '閲覧可能なエリア内の投票場所コード・投票場所名取得
                            dicReturn.Add(UserAccount.USERPLACECODE, Me.getDBString(dtUserAreaPlaceTable.Rows(i).Item("場所コード")))       ' ユーザーの所属する場所コード
                            dicReturn.Add(UserAccount.USERPLACENAME, Me.getDBString(dtUserAreaPlaceTable.Rows(i).Item("場所名")))           ' ユーザーの所属する場所名
                            Dim datArea As New DataTable

                            '閲覧可能なエリア内の投票場所取得SQL文設定
                            Dim strAreaSql As String = "SELECT 場所.c_skey AS 投票場所コード, 場所.c_data AS 投票場所名"
                            strAreaSql = strAreaSql & " FROM SENCOM AS 場所"
                            ' For "*" users the area code and area name do not come from an area
                            ' row. They come from the place row whose c_skey is '000'.
                            strAreaSql = strAreaSql & " WHERE 場所.c_id = 'W8' AND 場所.c_key = '1' AND 場所.c_skey = '000'"
                            datArea = dbOperate.GetDataTable(strAreaSql)
                            If datArea.Rows.Count > 0 Then
                                'エリアコード
                                dicReturn.Add(UserAccount.USERAREACODE, Me.getDBString(datArea.Rows(0).Item("投票場所コード")))
                                'エリア名
                                dicReturn.Add(UserAccount.USERAREANAME, Me.getDBString(datArea.Rows(0).Item("投票場所名")))
                            Else
                                errException = New ExceptionCommon("エリア情報が登録されていません。")
                                bolReturn = False
                            End If

                            '投票場情報をセットする
                            Dim conUser As New ConstituencyUser
                            Dim errExceptionVotePlace As ExceptionCommon = Nothing
                            ' On success bolReturn is set to False here only so that the per-area
                            ' voting-place query below is skipped. "*" users get every poll from
                            ' ConstituencyUser instead.
                            If conUser.GetAllPollsInfo(True, errExceptionVotePlace) Then
                                dicReturn.Add(UserAccount.USERVOTEPLACECODE, conUser.ArrAllPollsCode)
                                dicReturn.Add(UserAccount.USERVOTEPLACENAME, conUser.ArrAllPollsName)
                                bolReturn = False
                            Else
                                ' This Throw happens inside the Try, so one of the handlers below
                                ' catches it. It then goes through Logout, connection cleanup and
                                ' the final rethrow.
                                Throw errExceptionVotePlace
                            End If

                            Exit For

                        End If
                    Next i
                Else
                    '場所・エリアデータが存在しない場合
                    errException = New ExceptionCommon("投票場所・エリア情報が登録されていません。")
                    bolReturn = False
                End If

                '在留地投票場：投票場所が存在する場合
                If bolReturn Then
                    Dim dtUserZairyu As DataTable = New DataTable

                    '投票場所取得SQL文設定
                    Dim strSpotSql As String = "SELECT 場所.c_skey AS 投票場所コード, 場所.c_data AS 投票場所名"
                    Dim parameterSpot(0) As System.Data.SqlClient.SqlParameter
                    strSpotSql = strSpotSql & " FROM SENCOM AS 場所"
                    strSpotSql = strSpotSql & " WHERE 場所.c_id = 'W8' AND 場所.c_key = '1'"
                    ' The EXISTS subquery keeps a place whose c_ad1 contains the user's c_ad1
                    ' anywhere in it, through LIKE '%' + value + '%'. For a user value "02", a
                    ' place with "01,02" matches, and so does "102", because only containment is
                    ' tested.
                    strSpotSql = strSpotSql & " AND EXISTS(SELECT ユーザー.c_ad1"
                    strSpotSql = strSpotSql & " FROM SENCOM AS ユーザー"
                    strSpotSql = strSpotSql & " WHERE ユーザー.c_id = 'W8' AND ユーザー.c_key = '0' AND ユーザー.c_data = @param1"
                    strSpotSql = strSpotSql & " AND 場所.c_ad1 like '%' + ユーザー.c_ad1 + '%'"
                    strSpotSql = strSpotSql & " )"
                    parameterSpot(0) = New System.Data.SqlClient.SqlParameter("@param1", strUserID)

                    dtUserZairyu = dbOperate.GetDataTableParam(strSpotSql, parameterSpot)

                    Dim arrSpotCode As String() = Nothing
                    Dim arrSpotName As String() = Nothing

                    If dtUserZairyu.Rows.Count > 0 Then
                        For i2 = 0 To dtUserZairyu.Rows.Count - 1
                            ' Both arrays grow by one element per row with ReDim Preserve, so
                            ' position i2 of the code array and of the name array always come from
                            ' the same row.
                            ReDim Preserve arrSpotCode(i2)
                            ReDim Preserve arrSpotName(i2)
                            arrSpotCode(i2) = Me.getDBString(dtUserZairyu.Rows(i2).Item("投票場所コード"))
                            arrSpotName(i2) = Me.getDBString(dtUserZairyu.Rows(i2).Item("投票場所名"))
                        Next i2
                        dicReturn.Add(UserAccount.USERVOTEPLACECODE, arrSpotCode)                          ' 閲覧可能なエリア内の投票場所コード
                        dicReturn.Add(UserAccount.USERVOTEPLACENAME, arrSpotName)                          ' 閲覧可能なエリア内の投票場所名
                    Else
                        ' If no place contains the user's area, the login fails through the error
                        ' path, and the user is logged out again.
                        errException = New ExceptionCommon("投票場所情報が登録されていません。")
                        bolReturn = False
                    End If
                End If

            End If


        Catch ex As MessageDialogErrorException
            '--- 端末台帳に関するエラーの場合  --------------------------------
            errException = ex

        Catch ex As Exception
            '--- DB接続エラーの場合   -----------------------------------------
            errException = New ExceptionDbSelect( _
                ex.Message, _
                ex)

        End Try

        '--- エラー時処理 ----------------------------------------------------
        If Not errException Is Nothing Then
            ' This clears the user state that was partly set, so a failed Login leaves the object
            ' in the same state as after Logout.
            Call Me.Logout()
        End If

        '--- 解放処理 --------------------------------------------------------
        If Not datTable Is Nothing Then
            datTable.Dispose() : datTable = Nothing
        End If

        If Not bolConnect Then
            ' The method closes the connection only if it opened it itself.
            dbOperate.DestroyConnection()
        End If

        If Not errException Is Nothing Then
            ' The exception is thrown after cleanup, so on error the caller never receives the
            ' dictionary.
            Throw errException
        End If

        Return dicReturn

    End Function
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     ユーザーログアウト
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Logout()
        ' The restriction arrays are reset in place rather than reallocated, so references
        ' obtained through the properties stay valid.
        Call Me.clearValues()
    End Sub
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     グループテーブルチェック
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Function checkGroupTable() As Boolean
        'グループ情報テーブルの項目番号チェック
        Dim Result As Boolean = True
        Dim DB_conn As DbConnection = Nothing
        Dim datTable As DataTable = Nothing

        'chkitemsの項目数を変更した場合はここの項目数も変更すること
        Dim chkItems(41) As String
        chkItems(0) = "グループ"
        chkItems(1) = "レベル"
        chkItems(2) = "R期日前受付"
        chkItems(3) = "R期日前代理登録"
        chkItems(4) = "R期日前入場券再発行"
        chkItems(5) = "R期日前返票"
        chkItems(6) = "R期日前投票状況"
        chkItems(7) = "R当日投票受付"
        chkItems(8) = "R当日代理登録"
        chkItems(9) = "R当日入場券再発行"
        chkItems(10) = "R当日返票"
        chkItems(11) = "R入場券返戻"
        chkItems(12) = "R入場券返戻世帯"
        chkItems(13) = "R不在受付"
        chkItems(14) = "R不在交付滞在地"
        chkItems(15) = "R不在交付施設"
        chkItems(16) = "R不在交付施設一括"
        chkItems(17) = "R不在交付郵便"
        chkItems(18) = "R不在交付船員（登録地）"
        chkItems(19) = "R不在交付船員（指定港）"
        chkItems(20) = "R不在交付国外"
        chkItems(21) = "R不在一般受理"
        chkItems(22) = "R不在受理施設一括"
        chkItems(23) = "R不在受理船員（指定港）"
        chkItems(24) = "R不在受理船員（洋上）"
        chkItems(25) = "R不在受理南極"
        chkItems(26) = "R不在返票"
        chkItems(27) = "R情報修正"
        chkItems(28) = "Rマスタ登録"
        chkItems(29) = "Rホスト連携"
        chkItems(30) = "Rサーバー管理"
        chkItems(31) = "R帳票"
        chkItems(32) = "Rバーコード設計"
        chkItems(33) = "Rラベル設計"
        chkItems(34) = "Rメッセージ設定"
        chkItems(35) = "R受付画面制御"
        chkItems(36) = "Rアカウント設定"
        chkItems(37) = "R動作区分"
        chkItems(38) = "R詳細設定"
        chkItems(39) = "R端末情報登録"
        chkItems(40) = "UpdateTime"
        chkItems(41) = "UpdateUser"

        ' Only the SqlServer kind is examined. For any other kind the method returns True without
        ' looking at the table.
        Select Case AppGlobal.DB.Kind
            Case DatabaseKind.SqlServer
                Try
                    'DB接続
                    AppGlobal.DB.OpenConnection(False)

                    'getSchema実行
                    DB_conn = AppGlobal.DB.GetConnection()
                    ' The restriction array is {catalog, schema, table}, and Nothing means any
                    ' value. Columns of a table named グループ情報 in any schema are therefore listed.
                    datTable = DB_conn.GetSchema("Columns", New String() {Nothing, Nothing, "グループ情報"})
                    Dim i As Integer
                    For i = 0 To datTable.Rows.Count - 1
                        ' Contains on a String array uses ordinary string equality, so column
                        ' names must match exactly, including case and full-width characters.
                        If Not chkItems.Contains(datTable.Rows(i)("COLUMN_NAME").ToString) Then
                            Result = False
                            Exit For
                        End If
                    Next

                Catch ex As Exception
                    ' The connection is closed before wrapping the error, so the exception path
                    ' does not leave it open.
                    If AppGlobal.DB.IsOpened Then
                        AppGlobal.DB.CloseConnection(False)
                    End If
                    Throw New ExceptionCommon( _
                       "グループ情報取得中にエラーが発生しました。", _
                       ex)
                End Try

                '--- 接続が行われている場合処理停止 ----------------------------------
                If AppGlobal.DB.IsOpened Then
                    AppGlobal.DB.CloseConnection(False)
                End If
                If Not DB_conn Is Nothing Then
                    DB_conn = Nothing
                End If
                If Not datTable Is Nothing Then
                    datTable.Dispose() : datTable = Nothing
                End If
        End Select

        Return Result

    End Function
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     グループテーブル取得
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Function getGroupTable() As DataTable

        ' The method returns Nothing instead of throwing when the global database is absent or not
        ' created, so callers must test for Nothing.
        If AppGlobal.DB Is Nothing Then
            Return Nothing
        ElseIf Not AppGlobal.DB.IsCreated Then
            Return Nothing
        End If

        Dim strSql As String = "SELECT * FROM グループ情報"
        ' The cached field is cleared first. If the query throws, the cache is left as Nothing
        ' rather than holding an older table.
        groupTable = Nothing

        Try
            groupTable = AppGlobal.DB.GetDataTable(strSql)
        Catch ex As Exception
            ' The SQL text goes into the exception together with the original error.
            Throw New ExceptionCommon( _
                    "グループ情報の取得中にエラーが発生しました。", _
                    ex, _
                    strSql)
        End Try
        Return groupTable
    End Function
    ''' <summary>
    ''' Every row of the given table is inserted into グループ情報 on each connection that
    ''' GetDataTransaction returns, all under Serializable transactions. Everything is committed
    ''' only if every insert succeeds. Errors are not rethrown; they end as a False return.
    ''' </summary>
    Public Function groupInsert(ByRef groupTable As DataTable) As Boolean
        Dim result As Boolean = True
        Dim DB_tran() As DbTransaction = Nothing
        Dim DB_cmdtable() As DbCommand = Nothing
        Dim Commi As Integer
        Try
            AppGlobal.DB.OpenConnection(False)

            ' GetDataTransaction and GetDataCommand return arrays paired by index, and the loop
            ' below binds command n to transaction n.
            DB_tran = AppGlobal.DB.GetDataTransaction(System.Data.IsolationLevel.Serializable)
            DB_cmdtable = AppGlobal.DB.GetDataCommand()
            For Commi = 0 To DB_tran.Length - 1
                DB_cmdtable(Commi).Transaction = DB_tran(Commi)
            Next Commi
            Dim RecCount As Integer
            'INSERT追加
            For RecCount = 0 To groupTable.Rows.Count - 1
                For Commi = 0 To DB_tran.Length - 1

                    'コマンドタイムアウトの設定(無制限)
                    DB_cmdtable(Commi).CommandTimeout = 0

                    Dim strSql As String
                    Dim countSch As Integer

                    strSql = "INSERT INTO グループ情報("
                    strSql = strSql & "[グループ],"
                    strSql = strSql & "[レベル],"
                    strSql = strSql & "[R期日前受付],"
                    strSql = strSql & "[R期日前代理登録],"
                    strSql = strSql & "[R期日前入場券再発行],"
                    strSql = strSql & "[R期日前返票],"
                    strSql = strSql & "[R期日前投票状況],"
                    strSql = strSql & "[R当日投票受付],"
                    strSql = strSql & "[R当日代理登録],"
                    strSql = strSql & "[R当日入場券再発行],"
                    strSql = strSql & "[R当日返票],"
                    strSql = strSql & "[R入場券返戻],"
                    strSql = strSql & "[R入場券返戻世帯],"
                    strSql = strSql & "[R不在受付],"
                    strSql = strSql & "[R不在交付滞在地],"
                    strSql = strSql & "[R不在交付施設],"
                    strSql = strSql & "[R不在交付施設一括],"
                    strSql = strSql & "[R不在交付郵便],"
                    strSql = strSql & "[R不在交付船員（登録地）],"
                    strSql = strSql & "[R不在交付船員（指定港）],"
                    strSql = strSql & "[R不在交付国外],"
                    strSql = strSql & "[R不在一般受理],"
                    strSql = strSql & "[R不在受理施設一括],"
                    strSql = strSql & "[R不在受理船員（指定港）],"
                    strSql = strSql & "[R不在受理船員（洋上）],"
                    strSql = strSql & "[R不在受理南極],"
                    strSql = strSql & "[R不在返票],"
                    strSql = strSql & "[R情報修正],"
                    strSql = strSql & "[Rマスタ登録],"
                    strSql = strSql & "[Rホスト連携],"
                    strSql = strSql & "[Rサーバー管理],"
                    strSql = strSql & "[R帳票],"
                    strSql = strSql & "[Rバーコード設計],"
                    strSql = strSql & "[Rラベル設計],"
                    strSql = strSql & "[Rメッセージ設定],"
                    strSql = strSql & "[R受付画面制御],"
                    strSql = strSql & "[Rアカウント設定],"
                    strSql = strSql & "[R動作区分],"
                    strSql = strSql & "[R詳細設定],"
                    strSql = strSql & "[R端末情報登録],"
                    strSql = strSql & "[UpdateTime],"
                    strSql = strSql & "[UpdateUser]"
                    strSql = strSql & ")"
                    strSql = strSql & "VALUES("

                    ' Group, level, update time and update user are passed as parameters. The flag
                    ' columns are written into the SQL text as numbers, positionally in the order
                    ' of the column list above.
                    strSql = strSql & "@group,"
                    strSql = strSql & "@level"
                    ' The / operator makes each Integer flag a Double divided by 255: a stored 255
                    ' becomes 1 and a stored 0 becomes 0. Concatenation turns the Double into
                    ' text.
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R期日前受付")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R期日前代理登録")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R期日前入場券再発行")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R期日前返票")) / 255 & ""
                    ' The column in this position receives a constant 1, whatever the row holds.
                    strSql = strSql & "," & 1 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R当日投票受付")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R当日代理登録")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R当日入場券再発行")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R当日返票")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R入場券返戻")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R入場券返戻世帯")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R不在登録地")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R不在滞在地")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R不在施設")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R不在施設一括")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R不在郵便")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R不在船員")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R不在船員")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R不在国外")) / 255 & ""
                    ' This position also receives a constant 1, independent of the row.
                    strSql = strSql & "," & 1 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R不在施設一括")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R不在船員")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R不在船員")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R不在南極")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R不在返票")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("R情報修正")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("Rマスタ登録")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("Rホスト連携")) / 255 & ""
                    strSql = strSql & "," & CInt(groupTable.Rows(RecCount)("Rサーバー管理")) / 255 & ""
                    ' This position, the R帳票 column, also receives a constant 1.
                    strSql = strSql & "," & 1 & ""
                    ' In VB, CByte(True) is 255 and CByte(False) is 0, so after dividing by 255
                    ' these Boolean columns are written as 1 or 0.
                    strSql = strSql & "," & CByte(CBool(groupTable.Rows(RecCount)("Rバーコード設計"))) / 255 & ""
                    strSql = strSql & "," & CByte(CBool(groupTable.Rows(RecCount)("Rラベル設計"))) / 255 & ""
                    strSql = strSql & "," & CByte(CBool(groupTable.Rows(RecCount)("Rメッセージ設定"))) / 255 & ""
                    strSql = strSql & "," & CByte(CBool(groupTable.Rows(RecCount)("R受付画面制御"))) / 255 & ""
                    strSql = strSql & "," & CByte(CBool(groupTable.Rows(RecCount)("Rアカウント設定"))) / 255 & ""
                    strSql = strSql & "," & CByte(CBool(groupTable.Rows(RecCount)("R動作区分"))) / 255 & ""
                    strSql = strSql & "," & CByte(CBool(groupTable.Rows(RecCount)("R詳細設定"))) / 255 & ""
                    strSql = strSql & "," & CByte(CBool(groupTable.Rows(RecCount)("R端末情報登録"))) / 255 & ""
                    strSql = strSql & ",@updateTime"
                    strSql = strSql & ",@updateUser)"

                    DB_cmdtable(Commi).CommandText = strSql
                    ' The same command object is reused for every row, so the previous row's
                    ' parameters have to be removed first.
                    DB_cmdtable(Commi).Parameters.Clear()
                    Me.addTextParameter(DB_cmdtable(Commi), "@group", CStr(groupTable.Rows(RecCount)("グループ")))
                    Me.addTextParameter(DB_cmdtable(Commi), "@level", CStr(groupTable.Rows(RecCount)("レベル")))
                    ' UpdateTime is converted to a date, then to text in the current culture's
                    ' format, and sent as a string parameter.
                    Me.addTextParameter(DB_cmdtable(Commi), "@updateTime", CStr(CDate(groupTable.Rows(RecCount)("UpdateTime"))))
                    Me.addTextParameter(DB_cmdtable(Commi), "@updateUser", CStr(groupTable.Rows(RecCount)("UpdateUser")))
                    'データベース更新
                    countSch = DB_cmdtable(Commi).ExecuteNonQuery()

                Next Commi
            Next RecCount
        Catch ex As Exception
            ' The error is swallowed here, and result = False then triggers the rollback below.
            result = False
        End Try

        Try
            If Not DB_tran Is Nothing Then
                For Commi = 0 To DB_tran.Length - 1
                    ' All transactions are committed, or all are rolled back. If a commit fails
                    ' partway, the handler sets result to False, but transactions committed before
                    ' the failure stay committed.
                    If result = True Then
                        DB_tran(Commi).Commit()
                    Else
                        DB_tran(Commi).Rollback()
                    End If
                Next Commi
            End If
        Catch ex As Exception
            result = False
        End Try
        ' The connection is closed only after every transaction has finished.
        If AppGlobal.DB.IsOpened Then
            AppGlobal.DB.CloseConnection(False)
        End If
        ' Commands and transactions are disposed on both the success and the failure path.
        If Not DB_cmdtable Is Nothing Then
            For Commi = 0 To DB_cmdtable.Length - 1
                DB_cmdtable(Commi).Dispose()
                DB_cmdtable(Commi) = Nothing
            Next Commi
            DB_cmdtable = Nothing
        End If
        If Not DB_tran Is Nothing Then
            For Commi = 0 To DB_tran.Length - 1
                DB_tran(Commi).Dispose()
                DB_tran(Commi) = Nothing
            Next Commi
            DB_tran = Nothing
        End If
        If result = True Then
            Return result
        Else
            Return result
        End If
    End Function

#End Region

    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     文字列パラメータ追加
    ''' </summary>
    ''' <param name="cmdTarget">追加先のコマンド</param>
    ''' <param name="strName">パラメータ名</param>
    ''' <param name="strValue">パラメータ値</param>
    ''' <remarks></remarks>
    Private Sub addTextParameter(ByVal cmdTarget As DbCommand, _
                                 ByVal strName As String, _
                                 ByVal strValue As String)
        ' CreateParameter produces the provider's own parameter type, so the helper works with
        ' whichever DbCommand the database layer returns. DbType is not set, and the value is a
        ' string.
        Dim prmValue As DbParameter = cmdTarget.CreateParameter()
        prmValue.ParameterName = strName
        prmValue.Value = strValue
        cmdTarget.Parameters.Add(prmValue)
    End Sub
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     内部変数の初期化
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub clearValues()
        '--- ユーザー情報関連変数初期化 --------------------------------------
        mUserID = String.Empty
        mUserPersonalCode = String.Empty
        mUserPersonalName = String.Empty
        mUserOrganizationCode = String.Empty
        mUserOrganizationName = String.Empty
        mUserPostCode = String.Empty
        mUserPostName = String.Empty
        mGroupID = String.Empty
        mLevel = UserAccount.LEVEL_GUESTUSER

        '--- 機能制限関連変数初期化 ------------------------------------------
        '----- O機能日本語ゲストユーザー -----------------------------------
        'O機能日本語ゲストユーザーへの制限項目
        '---------------------------------------------------------
        '     0 = 期日前受付
        '     1 = 期日前代理登録
        '     2 = 期日前入場券再発行
        '     3 = 期日前返票
        '     4 = 期日前投票状況
        '     5 = 当日投票受付
        '     6 = 当日代理登録
        '     7 = 当日入場券再発行
        '     8 = 当日返票
        '     9 = 入場券返戻
        '    10 = 入場券返戻世帯
        If Me.mRestrictGuestUser Is Nothing Then
            ReDim Me.mRestrictGuestUser(10)
            ReDim Me.mRestrictGuestUserIndex(Me.mRestrictGuestUser.Length - 1)
        End If
        ' The guest function numbers are 100 to 104, 200 to 203 and 300 to 301, one per value
        ' position.
        Me.mRestrictGuestUserIndex(0) = UserAccount.CONTENTS_INDEX_GUESTUSER
        Me.mRestrictGuestUserIndex(1) = UserAccount.CONTENTS_INDEX_GUESTUSER + 1
        Me.mRestrictGuestUserIndex(2) = UserAccount.CONTENTS_INDEX_GUESTUSER + 2
        Me.mRestrictGuestUserIndex(3) = UserAccount.CONTENTS_INDEX_GUESTUSER + 3
        Me.mRestrictGuestUserIndex(4) = UserAccount.CONTENTS_INDEX_GUESTUSER + 4
        Me.mRestrictGuestUserIndex(5) = UserAccount.CONTENTS_INDEX_GUESTUSER + 100
        Me.mRestrictGuestUserIndex(6) = UserAccount.CONTENTS_INDEX_GUESTUSER + 101
        Me.mRestrictGuestUserIndex(7) = UserAccount.CONTENTS_INDEX_GUESTUSER + 102
        Me.mRestrictGuestUserIndex(8) = UserAccount.CONTENTS_INDEX_GUESTUSER + 103
        Me.mRestrictGuestUserIndex(9) = UserAccount.CONTENTS_INDEX_GUESTUSER + 200
        Me.mRestrictGuestUserIndex(10) = UserAccount.CONTENTS_INDEX_GUESTUSER + 201
        Dim intCount As Integer
        ' Resetting every guest value to RESTRICT_NONE (0) makes IsEnabled return False for each
        ' guest function until Login sets new values.
        For intCount = 0 To Me.mRestrictGuestUser.Length - 1
            Me.mRestrictGuestUser(intCount) = UserAccount.RESTRICT_NONE
        Next intCount

        '----- O機能日本語パワーユーザー ----------------------------------
        'O機能日本語パワーユーザーへの制限項目
        '---------------------------------------------------------
        '     0 = Ａ不在者受付
        '     1 = 交付 滞在地
        '     2 = 交付 施設
        '     3 = 交付 施設一括
        '     4 = 交付 郵便
        '     5 = 交付 船員（登録地）
        '     6 = 交付 船員（指定港）
        '     7 = 交付 国外
        '     8 = 一般受理
        '     9 = 受理 施設一括
        '    10 = 受理 船員（指定港）
        '    11 = 受理 船員（洋上）
        '    12 = 受理 南極
        '    13 = 返票
        If Me.mRestrictPowerUser Is Nothing Then
            ReDim Me.mRestrictPowerUser(13)
            ReDim Me.mRestrictPowerUserIndex(Me.mRestrictPowerUser.Length - 1)
        End If
        ' The power function numbers are 400, 410 to 416, 420 to 424 and 430.
        Me.mRestrictPowerUserIndex(0) = UserAccount.CONTENTS_INDEX_POWERUSER
        Me.mRestrictPowerUserIndex(1) = UserAccount.CONTENTS_INDEX_POWERUSER + 10
        Me.mRestrictPowerUserIndex(2) = UserAccount.CONTENTS_INDEX_POWERUSER + 11
        Me.mRestrictPowerUserIndex(3) = UserAccount.CONTENTS_INDEX_POWERUSER + 12
        Me.mRestrictPowerUserIndex(4) = UserAccount.CONTENTS_INDEX_POWERUSER + 13
        Me.mRestrictPowerUserIndex(5) = UserAccount.CONTENTS_INDEX_POWERUSER + 14
        Me.mRestrictPowerUserIndex(6) = UserAccount.CONTENTS_INDEX_POWERUSER + 15
        Me.mRestrictPowerUserIndex(7) = UserAccount.CONTENTS_INDEX_POWERUSER + 16
        Me.mRestrictPowerUserIndex(8) = UserAccount.CONTENTS_INDEX_POWERUSER + 20
        Me.mRestrictPowerUserIndex(9) = UserAccount.CONTENTS_INDEX_POWERUSER + 21
        Me.mRestrictPowerUserIndex(10) = UserAccount.CONTENTS_INDEX_POWERUSER + 22
        Me.mRestrictPowerUserIndex(11) = UserAccount.CONTENTS_INDEX_POWERUSER + 23
        Me.mRestrictPowerUserIndex(12) = UserAccount.CONTENTS_INDEX_POWERUSER + 24
        Me.mRestrictPowerUserIndex(13) = UserAccount.CONTENTS_INDEX_POWERUSER + 30
        For intCount = 0 To Me.mRestrictPowerUser.Length - 1
            Me.mRestrictPowerUser(intCount) = UserAccount.RESTRICT_NONE
        Next intCount

        '--- O機能日本語マスタユーザー ---------------------------------------
        'O機能日本語マスタユーザーへの制限項目
        '---------------------------------------------------------
        '     0 = 情報修正
        '     1 = 情報修正
        '     2 = 情報修正
        '     3 = 情報修正
        '     4 = Rマスタ登録
        '     5 = Rマスタ登録
        '     6 = Rマスタ登録
        '     7 = Rマスタ登録
        '     8 = Rホスト連携
        '     9 = Rホスト連携
        '    10 = Rホスト連携
        '    11 = Rホスト連携
        '    12 = Rホスト連携
        '    13 = Rサーバー管理
        '    14 = Rサーバー管理
        '    15 = Rサーバー管理
        '    16 = Rサーバー管理
        '    17 = Rバーコード設計
        '    18 = Rラベル設計
        '    19 = Rメッセージ設定
        '    20 = R受付画面制御
        '    21 = Rアカウント設定
        '    22 = R動作区分
        '    23 = R詳細設定
        '    24 = R端末情報登録
        If Me.mRestrictMaster Is Nothing Then
            ReDim Me.mRestrictMaster(24)
            ReDim Me.mRestrictMasterIndex(Me.mRestrictMaster.Length - 1)
        End If
        ' The master function numbers are 600 to 603, 610 to 613, 620 to 624, 630 to 633 and 700
        ' to 707. Numbers 700 to 707 still fall in IsEnabled's master range, because that range
        ' has no upper bound.
        Me.mRestrictMasterIndex(0) = UserAccount.CONTENTS_INDEX_MASTER
        Me.mRestrictMasterIndex(1) = UserAccount.CONTENTS_INDEX_MASTER + 1
        Me.mRestrictMasterIndex(2) = UserAccount.CONTENTS_INDEX_MASTER + 2
        Me.mRestrictMasterIndex(3) = UserAccount.CONTENTS_INDEX_MASTER + 3
        Me.mRestrictMasterIndex(4) = UserAccount.CONTENTS_INDEX_MASTER + 10
        Me.mRestrictMasterIndex(5) = UserAccount.CONTENTS_INDEX_MASTER + 11
        Me.mRestrictMasterIndex(6) = UserAccount.CONTENTS_INDEX_MASTER + 12
        Me.mRestrictMasterIndex(7) = UserAccount.CONTENTS_INDEX_MASTER + 13
        Me.mRestrictMasterIndex(8) = UserAccount.CONTENTS_INDEX_MASTER + 20
        Me.mRestrictMasterIndex(9) = UserAccount.CONTENTS_INDEX_MASTER + 21
        Me.mRestrictMasterIndex(10) = UserAccount.CONTENTS_INDEX_MASTER + 22
        Me.mRestrictMasterIndex(11) = UserAccount.CONTENTS_INDEX_MASTER + 23
        Me.mRestrictMasterIndex(12) = UserAccount.CONTENTS_INDEX_MASTER + 24
        Me.mRestrictMasterIndex(13) = UserAccount.CONTENTS_INDEX_MASTER + 30
        Me.mRestrictMasterIndex(14) = UserAccount.CONTENTS_INDEX_MASTER + 31
        Me.mRestrictMasterIndex(15) = UserAccount.CONTENTS_INDEX_MASTER + 32
        Me.mRestrictMasterIndex(16) = UserAccount.CONTENTS_INDEX_MASTER + 33
        Me.mRestrictMasterIndex(17) = UserAccount.CONTENTS_INDEX_MASTER + 100
        Me.mRestrictMasterIndex(18) = UserAccount.CONTENTS_INDEX_MASTER + 101
        Me.mRestrictMasterIndex(19) = UserAccount.CONTENTS_INDEX_MASTER + 102
        Me.mRestrictMasterIndex(20) = UserAccount.CONTENTS_INDEX_MASTER + 103
        Me.mRestrictMasterIndex(21) = UserAccount.CONTENTS_INDEX_MASTER + 104
        Me.mRestrictMasterIndex(22) = UserAccount.CONTENTS_INDEX_MASTER + 105
        Me.mRestrictMasterIndex(23) = UserAccount.CONTENTS_INDEX_MASTER + 106
        Me.mRestrictMasterIndex(24) = UserAccount.CONTENTS_INDEX_MASTER + 107
        For intCount = 0 To Me.mRestrictMaster.Length - 1
            ' All master entries start as False, so a logged-out instance has no master function
            ' enabled.
            Me.mRestrictMaster(intCount) = False
        Next intCount

        '--- 印刷物制限 ------------------------------------------------------
        'O機能帳票報告書の制限項目
        '-------------------------------------------------------------
        '     0 = 投票人名簿
        If Me.mRestrictPrint Is Nothing Then
            ' The print array holds one element, and clearValues never grows it.
            ReDim Me.mRestrictPrint(0)
        End If
        For intCount = 0 To Me.mRestrictPrint.Length - 1
            Me.mRestrictPrint(intCount) = UserAccount.RESTRICT_NONE
        Next intCount

    End Sub
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     不在者機能制限内部値取得
    ''' </summary>
    ''' <param name="intValue">変換対象の値</param>
    ''' <returns>Integer(変換された値)</returns>
    ''' <remarks></remarks>
    Private Function getAbsenteeRestrictBit(ByRef intValue As Integer) As Integer

        ' Both branches return intValue unchanged, so the stored restriction equals the database
        ' column value.
        If intValue = UserAccount.RESTRICT_NONE Or intValue = UserAccount.RESTRICT_ALL Then
            Return intValue
        Else
            Return intValue
        End If

    End Function
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     DBStrinf変換
    ''' </summary>
    ''' <param name="objValue">DBStrinf変換対象</param>
    ''' <returns>string(DBNull時 string.empty、通常時 キャスト後値)</returns>
    ''' <remarks></remarks>
    Private Function getDBString(ByRef objValue As Object) As String

        ' A DBNull becomes String.Empty. Any other value must already be a String, because
        ' DirectCast does no conversion, so a numeric column here throws InvalidCastException.
        If IsDBNull(objValue) Then
            Return String.Empty
        Else
            Return DirectCast(objValue, String)
        End If

    End Function
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     機能実行可否の判定
    ''' </summary>
    ''' <param name="intContentIndex">検出を行なう機能インデックス</param>
    ''' <param name="enmFunction">検出を行なう機能</param>
    ''' <returns>Boolean(true:実行可 / false:実行不可)</returns>
    ''' <remarks>
    '''     </remarks>
    Private Function getRestrictContentsFunction(ByRef intContentIndex As Integer, _
                                                 ByRef enmFunction As UserAccountFunction, _
                                                 ByRef intIndexs() As Integer, _
                                                 ByRef intValues() As Integer) As Boolean
        Dim bolReturn As Boolean = False
        Dim intCount As Integer

        ' The loop runs over the length of intValues, so intIndexs must be at least that long. The
        ' first matching index decides the result. A stored value other than 0 or 1 matches
        ' neither case and returns False; a stored 2, for example, gives False.
        For intCount = 0 To intValues.Length - 1
            If intIndexs(intCount) = intContentIndex Then
                Select Case intValues(intCount)
                    Case UserAccount.RESTRICT_NONE
                        bolReturn = False
                    Case UserAccount.RESTRICT_ALL
                        bolReturn = True
                End Select
                Exit For
            End If
        Next

        Return bolReturn

    End Function
    '''--------------------------------------------------------------------------
    ''' <summary>
    '''     機能制限設定
    ''' </summary>
    ''' <param name="intLevel">ユーザーレベル</param>
    ''' <param name="datRow">DBから読み込んだユーザー情報データ</param>
    ''' <remarks></remarks>
    Private Sub setRestrictValues(ByRef intLevel As Integer, _
                                  ByRef datRow As System.Data.DataRow)

        ' Restrictions are set from the level first and then refined from the group row. With
        ' datRow Nothing, as for fixed accounts, each tier keeps its level-based default.
        Dim intRecord As Integer
        Dim bolSetData As Boolean
        Dim bytData As Byte

        'ゲストユーザー
        If intLevel < UserAccount.LEVEL_GUESTUSER Then
            bytData = UserAccount.RESTRICT_NONE
        Else
            bytData = UserAccount.RESTRICT_ALL
        End If
        For intRecord = 0 To Me.mRestrictGuestUser.Length - 1
            ' The tier default is assigned first. The row value replaces it only when the default
            ' is RESTRICT_ALL and a row exists.
            mRestrictGuestUser(intRecord) = bytData
            If bytData = UserAccount.RESTRICT_ALL And Not datRow Is Nothing Then
                Select Case mRestrictGuestUserIndex(intRecord)
                    Case UserAccount.CONTENTS_INDEX_GUESTUSER
                        '0 = 期日前受付
                        mRestrictGuestUser(intRecord) = datRow("R期日前受付")
                    Case UserAccount.CONTENTS_INDEX_GUESTUSER + 1
                        '1 = 期日前代理登録
                        mRestrictGuestUser(intRecord) = datRow("R期日前代理登録")
                    Case UserAccount.CONTENTS_INDEX_GUESTUSER + 2
                        '2 = 期日前入場券再発行
                        mRestrictGuestUser(intRecord) = datRow("R期日前入場券再発行")
                    Case UserAccount.CONTENTS_INDEX_GUESTUSER + 3
                        '3 = 期日前返票
                        mRestrictGuestUser(intRecord) = datRow("R期日前返票")
                    Case UserAccount.CONTENTS_INDEX_GUESTUSER + 4
                        '4 = 期日前投票状況
                        mRestrictGuestUser(intRecord) = datRow("R期日前投票状況")
                    Case UserAccount.CONTENTS_INDEX_GUESTUSER + 100
                        '5 = 当日投票受付
                        mRestrictGuestUser(intRecord) = datRow("R当日投票受付")
                    Case UserAccount.CONTENTS_INDEX_GUESTUSER + 101
                        '6 = 当日代理登録
                        mRestrictGuestUser(intRecord) = datRow("R当日代理登録")
                    Case UserAccount.CONTENTS_INDEX_GUESTUSER + 102
                        '7 = 当日入場券再発行
                        mRestrictGuestUser(intRecord) = datRow("R当日入場券再発行")
                    Case UserAccount.CONTENTS_INDEX_GUESTUSER + 103
                        '8 = 当日返票
                        mRestrictGuestUser(intRecord) = datRow("R当日返票")
                    Case UserAccount.CONTENTS_INDEX_GUESTUSER + 200
                        '9 = 入場券返戻
                        mRestrictGuestUser(intRecord) = datRow("R入場券返戻")
                    Case UserAccount.CONTENTS_INDEX_GUESTUSER + 201
                        '10 = 入場券返戻世帯
                        mRestrictGuestUser(intRecord) = datRow("R入場券返戻世帯")
                End Select
            End If
        Next

        'パワーユーザー
        If intLevel < UserAccount.LEVEL_POWERUSER Then
            bytData = UserAccount.RESTRICT_NONE
        Else
            bytData = UserAccount.RESTRICT_ALL
        End If
        For intRecord = 0 To Me.mRestrictPowerUser.Length - 1
            mRestrictPowerUser(intRecord) = bytData
            If bytData = UserAccount.RESTRICT_ALL And Not datRow Is Nothing Then
                Select Case mRestrictPowerUserIndex(intRecord)
                    Case UserAccount.CONTENTS_INDEX_POWERUSER
                        'Ａ不在者受付
                        mRestrictPowerUser(intRecord) = datRow("R不在受付")
                    Case UserAccount.CONTENTS_INDEX_POWERUSER + 10
                        '交付 滞在地
                        mRestrictPowerUser(intRecord) = Me.getAbsenteeRestrictBit(CInt(datRow("R不在交付滞在地")))
                    Case UserAccount.CONTENTS_INDEX_POWERUSER + 11
                        '交付 施設
                        mRestrictPowerUser(intRecord) = Me.getAbsenteeRestrictBit(CInt(datRow("R不在交付施設")))
                    Case UserAccount.CONTENTS_INDEX_POWERUSER + 12
                        '交付 施設一括
                        mRestrictPowerUser(intRecord) = Me.getAbsenteeRestrictBit(CInt(datRow("R不在交付施設一括")))
                    Case UserAccount.CONTENTS_INDEX_POWERUSER + 13
                        '交付 郵便
                        mRestrictPowerUser(intRecord) = Me.getAbsenteeRestrictBit(CInt(datRow("R不在交付郵便")))
                    Case UserAccount.CONTENTS_INDEX_POWERUSER + 14
                        '交付 船員（登録地）
                        mRestrictPowerUser(intRecord) = Me.getAbsenteeRestrictBit(CInt(datRow("R不在交付船員（登録地）")))
                    Case UserAccount.CONTENTS_INDEX_POWERUSER + 15
                        '交付 船員（指定港）
                        mRestrictPowerUser(intRecord) = Me.getAbsenteeRestrictBit(CInt(datRow("R不在交付船員（指定港）")))
                    Case UserAccount.CONTENTS_INDEX_POWERUSER + 16
                        '交付 国外
                        mRestrictPowerUser(intRecord) = Me.getAbsenteeRestrictBit(CInt(datRow("R不在交付国外")))
                    Case UserAccount.CONTENTS_INDEX_POWERUSER + 20
                        '一般受理
                        mRestrictPowerUser(intRecord) = Me.getAbsenteeRestrictBit(CInt(datRow("R不在一般受理")))
                    Case UserAccount.CONTENTS_INDEX_POWERUSER + 21
                        '受理 施設一括
                        mRestrictPowerUser(intRecord) = Me.getAbsenteeRestrictBit(CInt(datRow("R不在受理施設一括")))
                    Case UserAccount.CONTENTS_INDEX_POWERUSER + 22
                        '受理 船員（指定港）
                        mRestrictPowerUser(intRecord) = Me.getAbsenteeRestrictBit(CInt(datRow("R不在受理船員（指定港）")))
                    Case UserAccount.CONTENTS_INDEX_POWERUSER + 23
                        '受理 船員（洋上）
                        mRestrictPowerUser(intRecord) = Me.getAbsenteeRestrictBit(CInt(datRow("R不在受理船員（洋上）")))
                    Case UserAccount.CONTENTS_INDEX_POWERUSER + 24
                        '受理 南極
                        mRestrictPowerUser(intRecord) = Me.getAbsenteeRestrictBit(CInt(datRow("R不在受理南極")))
                    Case UserAccount.CONTENTS_INDEX_POWERUSER + 30
                        '返票
                        mRestrictPowerUser(intRecord) = datRow("R不在返票")
                End Select
            End If
        Next

        'マスターユーザー
        bolSetData = (intLevel >= UserAccount.LEVEL_MASTER)
        For intRecord = 0 To Me.mRestrictMaster.Length - 1
            mRestrictMaster(intRecord) = bolSetData
            If bolSetData And Not datRow Is Nothing Then
                Select Case mRestrictMasterIndex(intRecord)
                    Case UserAccount.CONTENTS_INDEX_MASTER
                        '0 = 情報修正
                        mRestrictMaster(intRecord) = ((CInt(datRow("R情報修正")) And UserAccountCheckBoxMaster.Bit0010_Check) = UserAccountCheckBoxMaster.Bit0010_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 1
                        '1 = 情報修正
                        mRestrictMaster(intRecord) = ((CInt(datRow("R情報修正")) And UserAccountCheckBoxMaster.Bit0100_Check) = UserAccountCheckBoxMaster.Bit0100_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 2
                        '2 = 情報修正
                        mRestrictMaster(intRecord) = ((CInt(datRow("R情報修正")) And UserAccountCheckBoxMaster.Bit1000_Check) = UserAccountCheckBoxMaster.Bit1000_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 3
                        '3 = 情報修正
                        mRestrictMaster(intRecord) = ((CInt(datRow("R情報修正")) And UserAccountCheckBoxMaster.Bit10000_Check) = UserAccountCheckBoxMaster.Bit10000_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 10
                        '4 = Rマスタ登録
                        mRestrictMaster(intRecord) = ((CInt(datRow("Rマスタ登録")) And UserAccountCheckBoxMaster.Bit0010_Check) = UserAccountCheckBoxMaster.Bit0010_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 11
                        '5 = Rマスタ登録
                        mRestrictMaster(intRecord) = ((CInt(datRow("Rマスタ登録")) And UserAccountCheckBoxMaster.Bit0100_Check) = UserAccountCheckBoxMaster.Bit0100_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 12
                        '6 = Rマスタ登録
                        mRestrictMaster(intRecord) = ((CInt(datRow("Rマスタ登録")) And UserAccountCheckBoxMaster.Bit1000_Check) = UserAccountCheckBoxMaster.Bit1000_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 13
                        '7 = Rマスタ登録
                        mRestrictMaster(intRecord) = ((CInt(datRow("Rマスタ登録")) And UserAccountCheckBoxMaster.Bit10000_Check) = UserAccountCheckBoxMaster.Bit10000_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 20
                        '8 = Rホスト連携
                        mRestrictMaster(intRecord) = ((CInt(datRow("Rホスト連携")) And UserAccountCheckBoxMaster.Bit0010_Check) = UserAccountCheckBoxMaster.Bit0010_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 21
                        '9 = Rホスト連携
                        mRestrictMaster(intRecord) = ((CInt(datRow("Rホスト連携")) And UserAccountCheckBoxMaster.Bit0100_Check) = UserAccountCheckBoxMaster.Bit0100_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 22
                        '10 = Rホスト連携
                        mRestrictMaster(intRecord) = ((CInt(datRow("Rホスト連携")) And UserAccountCheckBoxMaster.Bit1000_Check) = UserAccountCheckBoxMaster.Bit1000_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 23
                        '11 = Rホスト連携
                        mRestrictMaster(intRecord) = ((CInt(datRow("Rホスト連携")) And UserAccountCheckBoxMaster.Bit10000_Check) = UserAccountCheckBoxMaster.Bit10000_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 24
                        '12 = Rホスト連携
                        mRestrictMaster(intRecord) = ((CInt(datRow("Rホスト連携")) And UserAccountCheckBoxMaster.Bit100000_Check) = UserAccountCheckBoxMaster.Bit100000_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 30
                        '13 = Rサーバー管理
                        mRestrictMaster(intRecord) = ((CInt(datRow("Rサーバー管理")) And UserAccountCheckBoxMaster.Bit0010_Check) = UserAccountCheckBoxMaster.Bit0010_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 31
                        '14 = Rサーバー管理
                        mRestrictMaster(intRecord) = ((CInt(datRow("Rサーバー管理")) And UserAccountCheckBoxMaster.Bit0100_Check) = UserAccountCheckBoxMaster.Bit0100_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 32
                        '15 = Rサーバー管理
                        mRestrictMaster(intRecord) = ((CInt(datRow("Rサーバー管理")) And UserAccountCheckBoxMaster.Bit1000_Check) = UserAccountCheckBoxMaster.Bit1000_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 33
                        '16 = Rサーバー管理
                        mRestrictMaster(intRecord) = ((CInt(datRow("Rサーバー管理")) And UserAccountCheckBoxMaster.Bit10000_Check) = UserAccountCheckBoxMaster.Bit10000_Check)
                    Case UserAccount.CONTENTS_INDEX_MASTER + 100
                        '17 = Rバーコード設計
                        mRestrictMaster(intRecord) = datRow("Rバーコード設計")
                    Case UserAccount.CONTENTS_INDEX_MASTER + 101
                        '18 = Rラベル設計
                        mRestrictMaster(intRecord) = datRow("Rラベル設計")
                    Case UserAccount.CONTENTS_INDEX_MASTER + 102
                        '19 = Rメッセージ設定
                        mRestrictMaster(intRecord) = datRow("Rメッセージ設定")
                    Case UserAccount.CONTENTS_INDEX_MASTER + 103
                        '20 = R受付画面制御
                        mRestrictMaster(intRecord) = datRow("R受付画面制御")
                    Case UserAccount.CONTENTS_INDEX_MASTER + 104
                        '21 = Rアカウント設定
                        mRestrictMaster(intRecord) = datRow("Rアカウント設定")
                    Case UserAccount.CONTENTS_INDEX_MASTER + 105
                        '22 = R動作区分
                        mRestrictMaster(intRecord) = datRow("R動作区分")
                    Case UserAccount.CONTENTS_INDEX_MASTER + 106
                        '23 = R詳細設定
                        mRestrictMaster(intRecord) = datRow("R詳細設定")
                    Case UserAccount.CONTENTS_INDEX_MASTER + 107
                        '24 = R端末情報登録
                        mRestrictMaster(intRecord) = datRow("R端末情報登録")
                End Select
            End If
        Next

        'パワーユーザー
        If intLevel < UserAccount.LEVEL_POWERUSER Then
            bytData = UserAccount.RESTRICT_NONE
        Else
            bytData = UserAccount.RESTRICT_ALL
        End If
        For intRecord = 0 To Me.mRestrictPrint.Length - 1
            mRestrictPrint(intRecord) = bytData
            If bytData = UserAccount.RESTRICT_ALL And Not datRow Is Nothing Then
                '0 = 投票人名簿
                mRestrictPrint(intRecord) = datRow("R帳票")
            End If
        Next

    End Sub

End Class
