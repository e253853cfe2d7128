' Holds one election record as public fields whose defaults (Integer.MinValue, Date.MinValue,
' empty strings) stand for values not yet loaded. The kind code can be read as a zero-padded
' string, and Clone gives a field-by-field copy. CompareTo orders records by execution day, then
' by ID, so a list of them can be sorted chronologically. The typed Equals checks a fixed subset
' of fields; Clone copies every field.
Imports Microsoft.VisualBasic

''' <summary>
''' 選挙データ
''' </summary>
''' <remarks>
'''   選挙に関連する一切の共通情報を定義します。
'''   種別とは重複する属性をdatElectionKindへ分離しました(2010/3/31)
''' </remarks>
Public Class ElectionData
    Implements System.IComparable

#Region "Property"

    ''' <summary>(物理キー)  選挙キー(id)</summary>
    Public ID As Integer = Integer.MinValue
    ''' <summary>              選挙種別コード(contest_type_code)</summary>
    Public KindCode As ElectionKind = ElectionKind.NONE
    ''' <summary>              選挙作業区分コード(election_work_kind_code)</summary>
    Public WorkKindCode As ElectionWorkKind = ElectionWorkKind.NONE
    ''' <summary>              選挙リスト区分コード(election_list_code)</summary>
    Public ListCode As ElectionListKind = ElectionListKind.NONE
    ''' <summary>              選挙作業区分名(election_work_kind_name)</summary>
    Public WorkKindName As String = String.Empty
    ''' <summary>              選挙リスト区分名(election_list_name)</summary>
    Public ListName As String = String.Empty
    ''' <summary>              選挙執行日</summary>
    Public ExecuteDay As Date = Date.MinValue
    ''' <summary>              選挙公式名(election_official_display_name)</summary>
    Public OfficialName As String = String.Empty
    ''' <summary>              選挙正式名称</summary>
    Public Name As String = String.Empty
    ''' <summary>              選挙表示名</summary>
    Public ShortName As String = String.Empty
    ''' <summary>              公示日(initial_profile_start_day)</summary>
    Public PublicDay As Date = Date.MinValue
    ''' <summary>              在外投票人名簿送付開始日(overseas_delivery_start_day)</summary>
    Public OverseasDeliverStart As Date = Date.MinValue
    ''' <summary>              名簿等送付期間開始日(delivery_start_day)</summary>
    Public DeliverStart As Date = Date.MinValue
    ''' <summary>              開票場発送期間終了日(delivery_end_day)</summary>
    Public DeliverEnd As Date = Date.MinValue
    ''' <summary>              選挙期日前投票所投票用紙及び投票用具送付期間開始日(ballot_paper_delivery_start_day)</summary>
    Public AcceptStart As Date = Date.MinValue
    ''' <summary>              選挙期日前投票所及び選挙当日投票所投票用紙及び投票用具送付期間開始日(ballot_paper_delivery_start_day_for_all)</summary>
    Public VoteStart As Date = Date.MinValue
    ''' <summary>              更新日時(entry_datum)</summary>
    Public EntryDatum As Date = Date.MinValue
    ''' <summary>              選挙権年齢</summary>
    Public VotingAge As Integer = Integer.MinValue
    ''' <summary>              デフォルト選挙公式名</summary>
    Public DefaultOfficialName As String = String.Empty
    ''' <summary>              デフォルト選挙正式名称</summary>
    Public DefaultName As String = String.Empty
    ''' <summary>              デフォルト選挙表示名</summary>
    Public DefaultShortName As String = String.Empty

#End Region

#Region "Function"

    ''' <summary>
    ''' 種別を文字列(ロード時の0埋め)に変換します
    ''' </summary>
    ''' <param name="intKindCode">種別コード</param>
    ''' <returns>0埋めされた文字列</returns>
    ''' <remarks></remarks>
    Public Shared Function KindCodeToString(ByRef intKindCode As ElectionKind) As String
        ' The enum converts implicitly to its underlying integer, so the check and padding below
        ' work on the numeric code.
        Dim intVal As Integer = intKindCode
        ' Any negative code gives an empty string rather than a padded negative number.
        If intVal < 0 Then
            ' ロードされていない(-1)時は空へ
            Return String.Empty
        End If
        ' Pads to at least two digits without truncating, so 3 becomes "03", 12 stays "12" and 123
        ' stays "123".
        Return intVal.ToString.PadLeft(2, "0"c)
    End Function

    Public Sub New()
        MyBase.New()
    End Sub

    Public ReadOnly Property KindCodeString() As String
        Get
            ' Recomputed on each read, so it always reflects the current KindCode.
            Return KindCodeToString(KindCode)
        End Get
    End Property

    ''' <summary>
    ''' Returns a new instance with all 21 fields copied one by one. A field added to the class must
    ''' also be added here, or clones will carry its default instead.
    ''' </summary>
    Public Function Clone() As ElectionData
        Dim newElection As New ElectionData
        newElection.ID = ID
        newElection.KindCode = KindCode
        newElection.WorkKindCode = WorkKindCode
        newElection.ListCode = ListCode
        newElection.WorkKindName = WorkKindName
        newElection.ListName = ListName
        newElection.ExecuteDay = ExecuteDay
        newElection.OfficialName = OfficialName
        newElection.Name = Name
        newElection.ShortName = ShortName
        newElection.PublicDay = PublicDay
        newElection.OverseasDeliverStart = OverseasDeliverStart
        newElection.DeliverStart = DeliverStart
        newElection.DeliverEnd = DeliverEnd
        newElection.AcceptStart = AcceptStart
        newElection.VoteStart = VoteStart
        newElection.EntryDatum = EntryDatum
        newElection.VotingAge = VotingAge
        newElection.DefaultOfficialName = DefaultOfficialName
        newElection.DefaultName = DefaultName
        newElection.DefaultShortName = DefaultShortName
        Return newElection
    End Function

    ''' <summary>
    ''' Objects that are not ElectionData compare as equal (0) instead of raising an error.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

        Dim intRtn As Integer

        If TypeOf obj Is ElectionData Then
            Dim datOther As ElectionData = CType(obj, ElectionData)
            ' Uses the whole-day part of the difference as the result. For example, an ExecuteDay
            ' two days after the other's gives 2. Times less than 24 hours apart give 0, so ID
            ' decides their order.
            intRtn = Me.ExecuteDay.Subtract(datOther.ExecuteDay).Days
            If intRtn = 0 Then
                ' Same-day records are ordered by ascending ID, giving a stable total order for
                ' distinct IDs.
                intRtn = Me.ID.CompareTo(datOther.ID)
            End If
        Else
            intRtn = 0
        End If

        Return intRtn

    End Function

    ''' <summary>
    ''' Compares ID, kind code, the three names, VotingAge and the eight dates. The work kind, list
    ''' code and name fields and the three default names are not compared. A Nothing argument yields
    ''' False.
    ''' </summary>
    Public Function Equals(ByRef datElection As ElectionData) As Boolean

        ' Strings are compared with String.Equals, which is case-sensitive and
        ' culture-insensitive. Dates match only when Date.Compare finds them identical to the
        ' tick.
        If Not datElection Is Nothing AndAlso _
                datElection.ID = Me.ID AndAlso _
                datElection.KindCode = Me.KindCode AndAlso _
                Date.Compare(datElection.ExecuteDay, Me.ExecuteDay) = 0 AndAlso _
                datElection.OfficialName.Equals(Me.OfficialName) AndAlso _
                datElection.Name.Equals(Me.Name) AndAlso _
                datElection.ShortName.Equals(Me.ShortName) AndAlso _
                Date.Compare(datElection.PublicDay, Me.PublicDay) = 0 AndAlso _
                Date.Compare(datElection.OverseasDeliverStart, Me.OverseasDeliverStart) = 0 AndAlso _
                Date.Compare(datElection.DeliverStart, Me.DeliverStart) = 0 AndAlso _
                Date.Compare(datElection.DeliverEnd, Me.DeliverEnd) = 0 AndAlso _
                Date.Compare(datElection.AcceptStart, Me.AcceptStart) = 0 AndAlso _
                Date.Compare(datElection.VoteStart, Me.VoteStart) = 0 AndAlso _
                Date.Compare(datElection.EntryDatum, Me.EntryDatum) = 0 AndAlso _
                datElection.VotingAge = Me.VotingAge Then
            Return True
        End If

        Return False

    End Function

#End Region

End Class
