Partial Public Class SystemSetting
    Inherits SettingBasis

    ''' <summary>
    ''' Settings holder built on SettingBasis. Every setting except the two Boolean flags is a
    ''' two-element array: element 0 holds the current value that the getter returns, and element 1
    ''' holds the new value that the setter writes. Assigning a property leaves its getter unchanged
    ''' until the new value is moved into element 0. mInitialzed is the value reported by
    ''' Initialzed, and the constructor leaves it False.
    ''' </summary>
    Private mInitialzed As Boolean

    ''' <summary>
    ''' This is a plain Boolean, not a two-slot array, so it has no pending value and no setter. It
    ''' keeps the mode read in the constructor for the life of the instance.
    ''' </summary>
    Private mSystemBefore As Boolean
    ''' <summary>
    ''' Each array from here on needs at least two elements, because the getter reads index 0 and
    ''' the setter writes index 1. A shorter array makes the setter throw IndexOutOfRangeException,
    ''' and a field left as Nothing makes both accessors throw NullReferenceException. An element
    ''' that was never assigned holds its type's default: False, 0, Nothing for String,
    ''' DateTime.MinValue for Date, and the zero value for an enum.
    ''' </summary>
    Private mPrefectureCode() As String
    ''' <summary>
    ''' mPrefectureName and the other text fields down to mChiefName use the same two-slot layout as
    ''' mPrefectureCode. Nothing in this class ties a name to its code, so PrefectureCode and
    ''' PrefectureName can hold values that do not belong together.
    ''' </summary>
    Private mPrefectureName() As String
    Private mLocalCode() As String
    Private mLocalName() As String
    Private mChairpersonName() As String
    Private mChiefName() As String
    ''' <summary>
    ''' This is the only Integer in the opening group. Its setter copies whatever Integer it is
    ''' given into element 1, so 0 and negative counts are kept unchanged.
    ''' </summary>
    Private mPlacePersonNumber() As Integer
    ''' <summary>
    ''' mAcceptTextVote through mAcceptTextElect are six separate String arrays. Each property reads
    ''' and writes only its own array, so changing one text never touches another.
    ''' </summary>
    Private mAcceptTextVote() As String
    Private mAcceptTextBook() As String
    Private mAcceptTextPage() As String
    Private mAcceptTextLine() As String
    Private mAcceptTextSex() As String
    Private mAcceptTextElect() As String
    Private mPaperTextName() As String
    ''' <summary>
    ''' The font name is kept as plain text. Setting it does not look up or check any installed
    ''' font.
    ''' </summary>
    Private mFontName() As String
    ''' <summary>
    ''' The four mPlaceAddCode arrays are independent Integers. Their setters do no range check and
    ''' no check between them, so any combination of numbers is stored as given.
    ''' </summary>
    Private mPlaceAddCodeTown() As Integer
    Private mPlaceAddCodeNum1() As Integer
    Private mPlaceAddCodeNum2() As Integer
    Private mPlaceAddCodeNum3() As Integer
    Private mPlaceRelationCode() As Integer
    Private mPlaceFamilyCode() As Integer
    Private mPlacePollsCode() As Integer
    ''' <summary>
    ''' The three code-length fields accept any Integer, including 0 and negatives, because their
    ''' setters only copy the value into element 1. No minimum or maximum length is enforced here.
    ''' </summary>
    Private mCodeLenAccept() As Integer
    Private mCodeLenConstituency() As Integer
    Private mCodeLenCounting() As Integer
    ''' <summary>
    ''' mPlaceHomeCode, mPlaceHomeCode1 and mPlaceHomeCode2 are three separate slots. None is
    ''' computed from the others, and setting one leaves the other two as they were.
    ''' </summary>
    Private mPlaceHomeCode() As Integer
    Private mPlaceHomeCode1() As Integer
    Private mPlaceHomeCode2() As Integer
    Private mSystemData() As SystemDataKind
    ''' <summary>
    ''' The penalty text and the penalty flag are separate arrays with separate properties. The text
    ''' can change while the flag stays as it was, and the other way round.
    ''' </summary>
    Private mReplacePenaltyText() As String
    Private mReplacePenalty() As Boolean
    Private mDefaultVoteCode() As String
    Private mBarcodeUseElectionID() As UseIDKind
    ''' <summary>
    ''' The prefix and suffix texts are stored independently. Neither setter checks length or
    ''' content, and Nothing is kept as Nothing.
    ''' </summary>
    Private mBarcodeCharBefore() As String
    Private mBarcodeCharAfter() As String
    Private mForMnthErsn() As Boolean
    Private mAcceptTicket() As Boolean
    ''' <summary>
    ''' Both date-format strings are stored exactly as given. Nothing here checks that either one is
    ''' a valid format pattern.
    ''' </summary>
    Private mPrtDateFormat() As String
    Private mPrtDateFormatS() As String
    Private mRevision() As Boolean
    Private mRelationSystemCode() As Integer
    Private mRelationHostCode() As Integer
    Private mInvalidProcess() As Boolean
    Private mWayOfNoElection() As WayOfNoElectionKind
    Private mAcceptOversea() As AcceptOverseaKind
    Private mUsePasswordZip() As Boolean
    Private mBarcodeCount() As Boolean
    Private mSearchElectorList() As Boolean
    Private mRevisionPath() As String
    Private mAcceptClear() As AcceptClearKind
    Private mAcceptSearchMax() As Integer
    Private mAcceptKanaText() As AcceptKanaTextKind
    Private mAcceptNeedDeputy() As Boolean
    Private mAcceptNeedWitness() As Boolean
    Private mAcceptHistoryCount() As Integer
    Private mAcceptSoundKind() As SoundKind
    Private mAcceptSoundPath() As String
    Private mSingleSignOn() As Boolean
    Private mSingleSignOnID() As String
    ''' <summary>
    ''' These are two Integer levels with no link between their setters. DoReject may be set below
    ''' or above DayChange, and neither value is limited to a range.
    ''' </summary>
    Private mAcceptLevelDayChange() As Integer
    Private mAcceptLevelDoReject() As Integer
    Private mAcceptAutoPrintTicket() As Boolean
    Private mAcceptClearAttention() As Boolean
    Private mAcceptShowMessage() As Boolean
    Private mAcceptShowDayAttention() As Boolean
    Private mAcceptVotePrintEnabled() As Integer
    Private mAcceptWideButtonEnabled() As Boolean
    Private mAcceptTransMessage() As Boolean
    ''' <summary>
    ''' This is the only Date array in the class. The setter keeps the full value, time of day
    ''' included, and does not cut it down to a date.
    ''' </summary>
    Private mAcceptTransDate() As Date
    Private mAcceptUseBackground() As Boolean
    Private mAcceptChangeViewIgnoreLevel() As Boolean
    Private mAcceptUseTabFocus() As Boolean
    Private mAcceptUseEnterFocus() As Boolean
    Private mAcceptShowPollingPlace() As Boolean
    Private mAcceptShowTownName() As Boolean
    Private mAcceptAfterMsg() As Boolean
    Private mUseExcelReport() As Boolean
    Private mXLSPrevToSave() As Boolean
    Private mUseFamilyBarcode() As Boolean
    Private mUseTerminalRestriction() As Boolean
    Private mDefaultReturnCode() As String
    Private mAcceptUseConditionKanjisimei() As Boolean
    Private mAcceptUnitAction() As Boolean
    Private mAcceptPrintSendLabel() As Boolean
    Private mAcceptPrintAddressLabel() As Boolean
    Private mAcceptPrintCertificateHome() As Boolean
    Private mAcceptPrintSendStay() As Boolean
    Private mAcceptPrintSendInstitution() As Boolean
    Private mAcceptPrintSendPost() As Boolean
    Private mDivideDefaultAll() As Boolean
    Private mDivideDefaultDouble() As Boolean
    Private mDivideDefaultName1() As String
    Private mDivideDefaultName2() As String
    Private mAcceptReasonEnterAction() As Boolean
    Private mAcceptUseCountPrint() As Boolean
    Private mPrintOathButtonBefore() As Boolean
    Private mPrintOathButtonAbsent() As Boolean
    Private mAcceptBefAgeBefore() As Boolean
    Private mAcceptAftAgeAbsent() As Boolean
    Private mShowPersonNumberBefore() As Boolean
    Private mEnforceInstiTrans() As Boolean
    Private mDivRequestVersion() As String
    Private mEtosCooperation() As Boolean
    Private mAcceptHomeReadBarcode() As Boolean
    Private mAbridListTitle() As Boolean
    Private mAcceptPrintEnvelope() As Boolean
    Private mFacilitiesVoteList() As Boolean
    Private mSendInstitutionBDay() As Boolean
    Private mPrintCounter() As Boolean
    Private mSumVoterAddBefore() As Boolean
    Private mSumVoterAddAbsent() As Boolean
    Private mAcceptExecuteUseDefault() As Boolean
    Private mAcceptDateNoCheck() As Boolean
    Private mAcceptUseVoteSum() As Boolean
    Private mVoteNumRate() As VoteViewKind
    Private mZipCompress() As Boolean
    Private mCustomCode() As String
    Private mCustomCodeUse() As Boolean
    Private mAcceptFamlyCodeUse() As Boolean
    Private mPluralWard() As Boolean
    Private mErasedCanVote() As Boolean
    Private mTransAddVoter() As Boolean
    Private mCounterUseBefore() As Boolean
    Private mCounterUseAbsent() As Boolean
    Private mTransPrefAddVoter() As TransPrefAddVoterKind
    ''' <summary>
    ''' The execute-day kind, place number and text work as a set. AcceptExecuteDay reads element 0
    ''' of all three, so a stored kind is reported only once all three current values meet its
    ''' condition.
    ''' </summary>
    Private mAcceptExecuteDay() As AcceptExecuteDayKind
    ''' <summary>
    ''' Element 0 of this array is the number that AcceptExecuteDay compares with zero.
    ''' </summary>
    Private mAcceptPlaceExecuteDay() As Integer
    Private mAcceptTextExecuteDay() As String
    ''' <summary>
    ''' setLoginPasswordOmit saves element 1 of this array to the row with ID WKZn0 and CodeI 0, as
    ''' DataI 1 for True and 0 for False.
    ''' </summary>
    Private mLoginPasswordOmit() As Boolean
    ''' <summary>
    ''' getErrorLogDirPath fills element 1 from DataS of the WKZn0 row with CodeI 1.
    ''' setErrorLogDirPath writes element 1 back to that same row, passing it through
    ''' GetSqlStringValue first.
    ''' </summary>
    Private mErrorLogDirPath() As String
    ''' <summary>
    ''' WKZn0 rows with CodeI 2 and 3 back this field and the next one. On load, only a DataI of
    ''' exactly 1 gives True, so a stored 2 reads back as False and is then saved as 0.
    ''' </summary>
    Private mAcceptReissueAndVote() As Boolean
    Private mAcceptAbsentDifferentAttr() As Boolean
    ''' <summary>
    ''' Loaded by number from the WKZn0 row with CodeI 4: 0 to 3 map to COMPUTER, LOGONUSER,
    ''' LOGONDOMAIN and SYSTEMID. A stored 7 matches no case, so element 1 keeps whatever it held
    ''' before the load.
    ''' </summary>
    Private mSystemNameKind() As SystemNameKindKind
    ''' <summary>
    ''' Backed by the row WKZ10 with CodeI 100. The same CodeI under WKZ20 holds mRateShow, so the
    ''' ID 'WKZ10' in both the filter and the insert data is what keeps the two rows apart.
    ''' </summary>
    Private mDisregardAfterExecution() As Boolean
    ''' <summary>
    ''' Backed by the row WKZ10 with CodeI 101 and copied as a plain integer in both directions. A
    ''' stored -2 loads as -2, unlike mReactivationCount.
    ''' </summary>
    Private mSubtractCountRetuen() As Integer
    ''' <summary>
    ''' mUseReportReasonTotal, mUseQualifiedRptVote and mBeforeShiftAbsence use WKZ10 with CodeI
    ''' 211, 213 and 214. Each is saved as 1 or 0, and each loads as True only for 1.
    ''' </summary>
    Private mUseReportReasonTotal() As Boolean
    ''' <summary>
    ''' This is an Integer, unlike the Boolean fields around it. The row WKZ10 with CodeI 201 is
    ''' copied as a number both ways, so 2 stays 2 and is never reduced to a flag.
    ''' </summary>
    Private mUseAnotherPaperRptVote() As Integer
    Private mUseQualifiedRptVote() As Boolean
    Private mBeforeShiftAbsence() As Boolean
    ''' <summary>
    ''' Backed by the row WKZ20 with CodeI 100. Loading maps 1 to INDIVIDUAL, 2 to EXCLUSION, and
    ''' every other number, 0 included, to NONE. Saving writes the enum's own number.
    ''' </summary>
    Private mRateShow() As RateShowKind
    ''' <summary>
    ''' Shares the row WKZ20 with CodeI 101 with mReplaceRetuen. DataS holds this text and DataI
    ''' holds the flag, so one load or one save always handles both together.
    ''' </summary>
    Private mReplaceRetuenText() As String
    ''' <summary>
    ''' Loaded from DataI of the shared row, where only 1 gives True. The text in DataS is read in
    ''' the same step.
    ''' </summary>
    Private mReplaceRetuen() As Boolean
    ''' <summary>
    ''' Backed by the row WKZ20 with CodeI 102. Loading raises negatives to 0, but saving writes
    ''' element 1 unchanged, so -3 in memory is stored as -3 and comes back as 0.
    ''' </summary>
    Private mReactivationCount() As Integer
    ''' <summary>
    ''' WKZ20 with CodeI 201 and 202 back this flag and mUseReportRevised. CodeI 201 also appears
    ''' under WKZ10 for mUseAnotherPaperRptVote, and only the ID keeps those rows apart.
    ''' </summary>
    Private mUseReportTempVote() As Boolean
    Private mUseReportRevised() As Boolean
    ''' <summary>
    ''' Filled from DataS of the row PLY00 with CodeI 110. That ID sits outside the WKZ IDs that the
    ''' other report settings use.
    ''' </summary>
    Private mBarLabelRptName() As String

    ''' <summary>
    ''' The constructor runs its steps in a fixed order. mSystemBefore is assigned first, so
    ''' SystemBefore already holds the mode when the two helper calls run.
    ''' </summary>
    Sub New()
        ' The mode is copied once from AppGlobal. A later change to AppGlobal.SystemModeBefore
        ' does not reach an instance that already exists.
        Me.mSystemBefore = AppGlobal.SystemModeBefore
        ' Every getter and setter indexes an array field, so each field must hold an array of at
        ' least two elements before any property is read or assigned.
        Call propertyValuesInitialize()
        ' This is assigned after propertyValuesInitialize, so any value that call leaves in
        ' mInitialzed is reset to False before the defaults are applied.
        Me.mInitialzed = False
        ' This runs last, so it sees SystemBefore already set and Initialzed already False.
        Call propertyValuesSetDefault()
    End Sub
    ''' <summary>
    ''' Read-only and fixed at construction. There is no pending slot, so it cannot be changed the
    ''' way the array-backed settings are.
    ''' </summary>
    ReadOnly Property SystemBefore As Boolean
        Get
            ' Reads a plain field and indexes no array. It therefore does not depend on
            ' propertyValuesInitialize having built the setting arrays.
            Return mSystemBefore
        End Get
    End Property
    ''' <summary>
    ''' The value is returned by assigning to the property name. With no setter, only code inside
    ''' the class can change mInitialzed.
    ''' </summary>
    ReadOnly Property Initialzed As Boolean
        Get
            ' Like SystemBefore, this reads a plain field and indexes no setting array.
            Initialzed = Me.mInitialzed
        End Get
    End Property
    ''' <summary>
    ''' Only one setter in this class checks or alters its input, AcceptPlaceExecuteDay. Codes,
    ''' names, paths and lengths are stored exactly as given, including Nothing and negative
    ''' numbers. Setting a property and then reading it returns the previous current value.
    ''' </summary>
    Property PrefectureCode As String
        Get
            ' Returns element 0 as it stands and never falls back to element 1. A code that has
            ' been set or loaded into the pending slot stays hidden here until it is moved across.
            Return mPrefectureCode(0)
        End Get
        Set(ByVal value As String)
            mPrefectureCode(1) = value
        End Set
    End Property
    Property PrefectureName As String
        Get
            Return mPrefectureName(0)
        End Get
        Set(ByVal value As String)
            mPrefectureName(1) = value
        End Set
    End Property
    Property LocalCode As String
        Get
            Return mLocalCode(0)
        End Get
        Set(ByVal value As String)
            mLocalCode(1) = value
        End Set
    End Property
    Property LocalName As String
        Get
            Return mLocalName(0)
        End Get
        Set(ByVal value As String)
            mLocalName(1) = value
        End Set
    End Property
    Property ChairpersonName As String
        Get
            Return mChairpersonName(0)
        End Get
        Set(ByVal value As String)
            mChairpersonName(1) = value
        End Set
    End Property
    Property ChiefName As String
        Get
            Return mChiefName(0)
        End Get
        Set(ByVal value As String)
            mChiefName(1) = value
        End Set
    End Property
    Property PlacePersonNumber As Integer
        Get
            Return mPlacePersonNumber(0)
        End Get
        Set(ByVal value As Integer)
            ' For example, with element 0 at 3, setting 5 puts 5 in element 1, and
            ' PlacePersonNumber still reads 3.
            mPlacePersonNumber(1) = value
        End Set
    End Property
    Property AcceptTextVote As String
        Get
            Return mAcceptTextVote(0)
        End Get
        Set(ByVal value As String)
            mAcceptTextVote(1) = value
        End Set
    End Property
    Property AcceptTextBook As String
        Get
            Return mAcceptTextBook(0)
        End Get
        Set(ByVal value As String)
            mAcceptTextBook(1) = value
        End Set
    End Property
    Property AcceptTextPage As String
        Get
            Return mAcceptTextPage(0)
        End Get
        Set(ByVal value As String)
            mAcceptTextPage(1) = value
        End Set
    End Property
    Property AcceptTextLine As String
        Get
            Return mAcceptTextLine(0)
        End Get
        Set(ByVal value As String)
            mAcceptTextLine(1) = value
        End Set
    End Property
    Property AcceptTextSex As String
        Get
            Return mAcceptTextSex(0)
        End Get
        Set(ByVal value As String)
            mAcceptTextSex(1) = value
        End Set
    End Property
    Property AcceptTextElect As String
        Get
            Return mAcceptTextElect(0)
        End Get
        Set(ByVal value As String)
            mAcceptTextElect(1) = value
        End Set
    End Property
    Property PaperTextName As String
        Get
            Return mPaperTextName(0)
        End Get
        Set(ByVal value As String)
            mPaperTextName(1) = value
        End Set
    End Property
    Property FontName As String
        Get
            Return mFontName(0)
        End Get
        Set(ByVal value As String)
            mFontName(1) = value
        End Set
    End Property
    Property PlaceAddCodeTown As Integer
        Get
            Return mPlaceAddCodeTown(0)
        End Get
        Set(ByVal value As Integer)
            mPlaceAddCodeTown(1) = value
        End Set
    End Property
    Property PlaceAddCodeNum1 As Integer
        Get
            Return mPlaceAddCodeNum1(0)
        End Get
        Set(ByVal value As Integer)
            mPlaceAddCodeNum1(1) = value
        End Set
    End Property
    Property PlaceAddCodeNum2 As Integer
        Get
            Return mPlaceAddCodeNum2(0)
        End Get
        Set(ByVal value As Integer)
            mPlaceAddCodeNum2(1) = value
        End Set
    End Property
    Property PlaceAddCodeNum3 As Integer
        Get
            Return mPlaceAddCodeNum3(0)
        End Get
        Set(ByVal value As Integer)
            mPlaceAddCodeNum3(1) = value
        End Set
    End Property
    Property PlaceRelationCode As Integer
        Get
            Return mPlaceRelationCode(0)
        End Get
        Set(ByVal value As Integer)
            mPlaceRelationCode(1) = value
        End Set
    End Property
    Property PlaceFamilyCode As Integer
        Get
            Return mPlaceFamilyCode(0)
        End Get
        Set(ByVal value As Integer)
            mPlaceFamilyCode(1) = value
        End Set
    End Property
    Property PlacePollsCode As Integer
        Get
            Return mPlacePollsCode(0)
        End Get
        Set(ByVal value As Integer)
            mPlacePollsCode(1) = value
        End Set
    End Property
    Property CodeLenAccept As Integer
        Get
            Return mCodeLenAccept(0)
        End Get
        Set(ByVal value As Integer)
            mCodeLenAccept(1) = value
        End Set
    End Property
    Property CodeLenConstituency As Integer
        Get
            Return mCodeLenConstituency(0)
        End Get
        Set(ByVal value As Integer)
            mCodeLenConstituency(1) = value
        End Set
    End Property
    Property CodeLenCounting As Integer
        Get
            Return mCodeLenCounting(0)
        End Get
        Set(ByVal value As Integer)
            mCodeLenCounting(1) = value
        End Set
    End Property
    Property PlaceHomeCode As Integer
        Get
            Return mPlaceHomeCode(0)
        End Get
        Set(ByVal value As Integer)
            mPlaceHomeCode(1) = value
        End Set
    End Property
    Property PlaceHomeCode1 As Integer
        Get
            Return mPlaceHomeCode1(0)
        End Get
        Set(ByVal value As Integer)
            mPlaceHomeCode1(1) = value
        End Set
    End Property
    Property PlaceHomeCode2 As Integer
        Get
            Return mPlaceHomeCode2(0)
        End Get
        Set(ByVal value As Integer)
            mPlaceHomeCode2(1) = value
        End Set
    End Property
    ''' <summary>
    ''' Enum-typed setters store any value of the enum type. They do not check that the value names
    ''' a defined member.
    ''' </summary>
    Property SystemData As SystemDataKind
        Get
            Return mSystemData(0)
        End Get
        Set(ByVal value As SystemDataKind)
            mSystemData(1) = value
        End Set
    End Property
    Property ReplacePenaltyText As String
        Get
            Return mReplacePenaltyText(0)
        End Get
        Set(ByVal value As String)
            mReplacePenaltyText(1) = value
        End Set
    End Property
    ''' <summary>
    ''' This flag and ReplacePenaltyText are set separately. Turning the flag on does not require a
    ''' text, and turning it off does not clear the text.
    ''' </summary>
    Property ReplacePenalty As Boolean
        Get
            Return mReplacePenalty(0)
        End Get
        Set(ByVal value As Boolean)
            mReplacePenalty(1) = value
        End Set
    End Property
    Property DefaultVoteCode As String
        Get
            Return mDefaultVoteCode(0)
        End Get
        Set(ByVal value As String)
            mDefaultVoteCode(1) = value
        End Set
    End Property
    Property BarcodeUseElectionID As UseIDKind
        Get
            Return mBarcodeUseElectionID(0)
        End Get
        Set(ByVal value As UseIDKind)
            mBarcodeUseElectionID(1) = value
        End Set
    End Property
    Property WayOfNoElection As WayOfNoElectionKind
        Get
            Return mWayOfNoElection(0)
        End Get
        Set(ByVal value As WayOfNoElectionKind)
            mWayOfNoElection(1) = value
        End Set
    End Property
    ''' <summary>
    ''' getBarLabelRptName fills element 1, not element 0. A report name that has just been loaded
    ''' is not what this getter returns until it becomes current.
    ''' </summary>
    Property BarLabelRptName As String
        Get
            Return mBarLabelRptName(0)
        End Get
        Set(ByVal value As String)
            mBarLabelRptName(1) = value
        End Set
    End Property
    Property BarcodeCharBefore As String
        Get
            Return mBarcodeCharBefore(0)
        End Get
        Set(ByVal value As String)
            mBarcodeCharBefore(1) = value
        End Set
    End Property
    Property BarcodeCharAfter As String
        Get
            Return mBarcodeCharAfter(0)
        End Get
        Set(ByVal value As String)
            mBarcodeCharAfter(1) = value
        End Set
    End Property
    Property PrtDateFormat As String
        Get
            Return mPrtDateFormat(0)
        End Get
        Set(ByVal value As String)
            mPrtDateFormat(1) = value
        End Set
    End Property
    Property PrtDateFormatS As String
        Get
            Return mPrtDateFormatS(0)
        End Get
        Set(ByVal value As String)
            mPrtDateFormatS(1) = value
        End Set
    End Property
    Property ForMnthErsn As Boolean
        Get
            Return mForMnthErsn(0)
        End Get
        Set(ByVal value As Boolean)
            mForMnthErsn(1) = value
        End Set
    End Property
    Property AcceptTicket As Boolean
        Get
            Return mAcceptTicket(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptTicket(1) = value
        End Set
    End Property
    Property AcceptClear As AcceptClearKind
        Get
            Return mAcceptClear(0)
        End Get
        Set(ByVal value As AcceptClearKind)
            mAcceptClear(1) = value
        End Set
    End Property
    ''' <summary>
    ''' No lower or upper limit is applied, so a maximum of 0 or a negative number is kept exactly
    ''' as set.
    ''' </summary>
    Property AcceptSearchMax As Integer
        Get
            Return mAcceptSearchMax(0)
        End Get
        Set(ByVal value As Integer)
            mAcceptSearchMax(1) = value
        End Set
    End Property
    Property AcceptKanaText As AcceptKanaTextKind
        Get
            Return mAcceptKanaText(0)
        End Get
        Set(ByVal value As AcceptKanaTextKind)
            mAcceptKanaText(1) = value
        End Set
    End Property
    Property AcceptNeedDeputy As Boolean
        Get
            Return mAcceptNeedDeputy(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptNeedDeputy(1) = value
        End Set
    End Property
    Property AcceptNeedWitness As Boolean
        Get
            Return mAcceptNeedWitness(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptNeedWitness(1) = value
        End Set
    End Property
    Property AcceptHistoryCount As Integer
        Get
            Return mAcceptHistoryCount(0)
        End Get
        Set(ByVal value As Integer)
            mAcceptHistoryCount(1) = value
        End Set
    End Property
    ''' <summary>
    ''' The sound kind and AcceptSoundPath are independent slots. Choosing a kind does not check
    ''' that a path is set, and the path is kept whatever kind is chosen.
    ''' </summary>
    Property AcceptSoundKind As SoundKind
        Get
            Return mAcceptSoundKind(0)
        End Get
        Set(ByVal value As SoundKind)
            mAcceptSoundKind(1) = value
        End Set
    End Property
    Property AcceptSoundPath As String
        Get
            Return mAcceptSoundPath(0)
        End Get
        Set(ByVal value As String)
            mAcceptSoundPath(1) = value
        End Set
    End Property
    ''' <summary>
    ''' SingleSignOn and SingleSignOnID are set separately. Turning the flag on does not require an
    ''' ID, and the ID is kept while the flag is off.
    ''' </summary>
    Property SingleSignOn As Boolean
        Get
            Return mSingleSignOn(0)
        End Get
        Set(ByVal value As Boolean)
            mSingleSignOn(1) = value
        End Set
    End Property
    Property SingleSignOnID As String
        Get
            Return mSingleSignOnID(0)
        End Get
        Set(ByVal value As String)
            mSingleSignOnID(1) = value
        End Set
    End Property
    Property AcceptLevelDayChange As Integer
        Get
            Return mAcceptLevelDayChange(0)
        End Get
        Set(ByVal value As Integer)
            mAcceptLevelDayChange(1) = value
        End Set
    End Property
    Property AcceptLevelDoReject As Integer
        Get
            Return mAcceptLevelDoReject(0)
        End Get
        Set(ByVal value As Integer)
            mAcceptLevelDoReject(1) = value
        End Set
    End Property
    Property AcceptAutoPrintTicket As Boolean
        Get
            Return mAcceptAutoPrintTicket(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptAutoPrintTicket(1) = value
        End Set
    End Property
    Property AcceptClearAttention As Boolean
        Get
            Return mAcceptClearAttention(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptClearAttention(1) = value
        End Set
    End Property
    Property AcceptShowMessage As Boolean
        Get
            Return mAcceptShowMessage(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptShowMessage(1) = value
        End Set
    End Property
    Property AcceptShowDayAttention As Boolean
        Get
            Return mAcceptShowDayAttention(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptShowDayAttention(1) = value
        End Set
    End Property
    ''' <summary>
    ''' This is an Integer property among Boolean ones. Its setter copies any number, so 2 or -1 are
    ''' kept and not reduced to 0 or 1.
    ''' </summary>
    Property AcceptVotePrintEnabled As Integer
        Get
            Return mAcceptVotePrintEnabled(0)
        End Get
        Set(ByVal value As Integer)
            mAcceptVotePrintEnabled(1) = value
        End Set
    End Property
    Property AcceptWideButtonEnabled As Boolean
        Get
            Return mAcceptWideButtonEnabled(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptWideButtonEnabled(1) = value
        End Set
    End Property
    ''' <summary>
    ''' Plain Booleans like mSystemBefore: no setting row holds them, so they keep False unless set.
    ''' AcceptMovedNoneMessage turns on the moved-voter warning on the accept page;
    ''' AcceptDeputySetCommon writes the voting method together with the proxy columns.
    ''' </summary>
    Private mAcceptMovedNoneMessage As Boolean
    Property AcceptMovedNoneMessage As Boolean
        Get
            Return mAcceptMovedNoneMessage
        End Get
        Set(ByVal value As Boolean)
            ' Takes effect at once. Unlike the two-slot properties, reading this right after
            ' setting it returns the new value.
            mAcceptMovedNoneMessage = value
        End Set
    End Property
    Private mAcceptDeputySetCommon As Boolean
    Property AcceptDeputySetCommon As Boolean
        Get
            Return mAcceptDeputySetCommon
        End Get
        Set(ByVal value As Boolean)
            ' Behaves the same way as AcceptMovedNoneMessage: a single field, no pending slot, and
            ' False until it is assigned.
            mAcceptDeputySetCommon = value
        End Set
    End Property
    Property AcceptTransMessage As Boolean
        Get
            Return mAcceptTransMessage(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptTransMessage(1) = value
        End Set
    End Property
    Property AcceptTransDate As Date
        Get
            Return mAcceptTransDate(0)
        End Get
        Set(ByVal value As Date)
            mAcceptTransDate(1) = value
        End Set
    End Property
    Property AcceptUseBackground As Boolean
        Get
            Return mAcceptUseBackground(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptUseBackground(1) = value
        End Set
    End Property
    Property AcceptChangeViewIgnoreLevel As Boolean
        Get
            Return mAcceptChangeViewIgnoreLevel(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptChangeViewIgnoreLevel(1) = value
        End Set
    End Property
    Property AcceptUseTabFocus As Boolean
        Get
            Return mAcceptUseTabFocus(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptUseTabFocus(1) = value
        End Set
    End Property
    Property AcceptUseEnterFocus As Boolean
        Get
            Return mAcceptUseEnterFocus(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptUseEnterFocus(1) = value
        End Set
    End Property
    Property AcceptShowPollingPlace As Boolean
        Get
            Return mAcceptShowPollingPlace(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptShowPollingPlace(1) = value
        End Set
    End Property
    Property AcceptShowTownName As Boolean
        Get
            Return mAcceptShowTownName(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptShowTownName(1) = value
        End Set
    End Property
    Property AcceptAfterMsg As Boolean
        Get
            Return mAcceptAfterMsg(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptAfterMsg(1) = value
        End Set
    End Property
    Property AcceptUnitAction As Boolean
        Get
            Return mAcceptUnitAction(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptUnitAction(1) = value
        End Set
    End Property
    ''' <summary>
    ''' The AcceptPrint flags from here to AcceptPrintSendPost each have their own array. Setting
    ''' one never changes another.
    ''' </summary>
    Property AcceptPrintSendLabel As Boolean
        Get
            Return mAcceptPrintSendLabel(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptPrintSendLabel(1) = value
        End Set
    End Property
    Property AcceptPrintAddressLabel As Boolean
        Get
            Return mAcceptPrintAddressLabel(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptPrintAddressLabel(1) = value
        End Set
    End Property
    Property AcceptPrintCertificateHome As Boolean
        Get
            Return mAcceptPrintCertificateHome(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptPrintCertificateHome(1) = value
        End Set
    End Property
    Property AcceptPrintSendStay As Boolean
        Get
            Return mAcceptPrintSendStay(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptPrintSendStay(1) = value
        End Set
    End Property
    Property AcceptPrintSendInstitution As Boolean
        Get
            Return mAcceptPrintSendInstitution(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptPrintSendInstitution(1) = value
        End Set
    End Property
    Property AcceptPrintSendPost As Boolean
        Get
            Return mAcceptPrintSendPost(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptPrintSendPost(1) = value
        End Set
    End Property
    ''' <summary>
    ''' DivideDefaultAll and DivideDefaultDouble are independent flags. This class does not stop
    ''' both from being True at the same time.
    ''' </summary>
    Property DivideDefaultAll As Boolean
        Get
            Return mDivideDefaultAll(0)
        End Get
        Set(ByVal value As Boolean)
            mDivideDefaultAll(1) = value
        End Set
    End Property
    Property DivideDefaultDouble As Boolean
        Get
            Return mDivideDefaultDouble(0)
        End Get
        Set(ByVal value As Boolean)
            mDivideDefaultDouble(1) = value
        End Set
    End Property
    ''' <summary>
    ''' DivideDefaultName1 and DivideDefaultName2 are separate slots. Nothing copies one into the
    ''' other or checks that they differ.
    ''' </summary>
    Property DivideDefaultName1 As String
        Get
            Return mDivideDefaultName1(0)
        End Get
        Set(ByVal value As String)
            mDivideDefaultName1(1) = value
        End Set
    End Property
    Property DivideDefaultName2 As String
        Get
            Return mDivideDefaultName2(0)
        End Get
        Set(ByVal value As String)
            mDivideDefaultName2(1) = value
        End Set
    End Property
    Property AcceptReasonEnterAction As Boolean
        Get
            Return mAcceptReasonEnterAction(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptReasonEnterAction(1) = value
        End Set
    End Property
    Property AcceptUseCountPrint As Boolean
        Get
            Return mAcceptUseCountPrint(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptUseCountPrint(1) = value
        End Set
    End Property
    ''' <summary>
    ''' The Before and Absent oath-button flags are stored separately, so either can be on without
    ''' the other.
    ''' </summary>
    Property PrintOathButtonBefore As Boolean
        Get
            Return mPrintOathButtonBefore(0)
        End Get
        Set(ByVal value As Boolean)
            mPrintOathButtonBefore(1) = value
        End Set
    End Property
    Property PrintOathButtonAbsent As Boolean
        Get
            Return mPrintOathButtonAbsent(0)
        End Get
        Set(ByVal value As Boolean)
            mPrintOathButtonAbsent(1) = value
        End Set
    End Property
    Property AcceptBefAgeBefore As Boolean
        Get
            Return mAcceptBefAgeBefore(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptBefAgeBefore(1) = value
        End Set
    End Property
    Property ShowPersonNumberBefore As Boolean
        Get
            Return mShowPersonNumberBefore(0)
        End Get
        Set(ByVal value As Boolean)
            mShowPersonNumberBefore(1) = value
        End Set
    End Property
    Property EnforceInstiTrans As Boolean
        Get
            Return mEnforceInstiTrans(0)
        End Get
        Set(ByVal value As Boolean)
            mEnforceInstiTrans(1) = value
        End Set
    End Property
    ''' <summary>
    ''' Kept as a String, so any text, including Nothing, is stored without being parsed as a
    ''' version.
    ''' </summary>
    Property DivRequestVersion As String
        Get
            Return mDivRequestVersion(0)
        End Get
        Set(ByVal value As String)
            mDivRequestVersion(1) = value
        End Set
    End Property
    Property EtosCooperation As Boolean
        Get
            Return mEtosCooperation(0)
        End Get
        Set(ByVal value As Boolean)
            mEtosCooperation(1) = value
        End Set
    End Property
    Property AcceptHomeReadBarcode As Boolean
        Get
            Return mAcceptHomeReadBarcode(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptHomeReadBarcode(1) = value
        End Set
    End Property
    Property AbridListTitle As Boolean
        Get
            Return mAbridListTitle(0)
        End Get
        Set(ByVal value As Boolean)
            mAbridListTitle(1) = value
        End Set
    End Property
    Property AcceptPrintEnvelope As Boolean
        Get
            Return mAcceptPrintEnvelope(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptPrintEnvelope(1) = value
        End Set
    End Property
    Property FacilitiesVoteList As Boolean
        Get
            Return mFacilitiesVoteList(0)
        End Get
        Set(ByVal value As Boolean)
            mFacilitiesVoteList(1) = value
        End Set
    End Property
    Property SendInstitutionBDay As Boolean
        Get
            Return mSendInstitutionBDay(0)
        End Get
        Set(ByVal value As Boolean)
            mSendInstitutionBDay(1) = value
        End Set
    End Property
    Property PrintCounter As Boolean
        Get
            Return mPrintCounter(0)
        End Get
        Set(ByVal value As Boolean)
            mPrintCounter(1) = value
        End Set
    End Property
    Property AcceptAftAgeAbsent As Boolean
        Get
            Return mAcceptAftAgeAbsent(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptAftAgeAbsent(1) = value
        End Set
    End Property
    ''' <summary>
    ''' The Before and Absent voter-add flags have separate arrays and setters. Changing one does
    ''' not change the other.
    ''' </summary>
    Property SumVoterAddBefore As Boolean
        Get
            Return mSumVoterAddBefore(0)
        End Get
        Set(ByVal value As Boolean)
            mSumVoterAddBefore(1) = value
        End Set
    End Property
    Property SumVoterAddAbsent As Boolean
        Get
            Return mSumVoterAddAbsent(0)
        End Get
        Set(ByVal value As Boolean)
            mSumVoterAddAbsent(1) = value
        End Set
    End Property
    Property AcceptExecuteUseDefault As Boolean
        Get
            Return mAcceptExecuteUseDefault(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptExecuteUseDefault(1) = value
        End Set
    End Property
    Property AcceptDateNoCheck As Boolean
        Get
            Return mAcceptDateNoCheck(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptDateNoCheck(1) = value
        End Set
    End Property
    ''' <summary>
    ''' CustomCode and CustomCodeUse are independent. Setting the text does not turn the flag on,
    ''' and turning the flag off does not clear the text.
    ''' </summary>
    Property CustomCode As String
        Get
            Return mCustomCode(0)
        End Get
        Set(ByVal value As String)
            mCustomCode(1) = value
        End Set
    End Property
    Property CustomCodeUse As Boolean
        Get
            Return mCustomCodeUse(0)
        End Get
        Set(ByVal value As Boolean)
            mCustomCodeUse(1) = value
        End Set
    End Property
    Property AcceptFamlyCodeUse As Boolean
        Get
            Return mAcceptFamlyCodeUse(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptFamlyCodeUse(1) = value
        End Set
    End Property
    Property PluralWard As Boolean
        Get
            Return mPluralWard(0)
        End Get
        Set(ByVal value As Boolean)
            mPluralWard(1) = value
        End Set
    End Property
    Property ErasedCanVote As Boolean
        Get
            Return mErasedCanVote(0)
        End Get
        Set(ByVal value As Boolean)
            mErasedCanVote(1) = value
        End Set
    End Property
    Property TransAddVoter As Boolean
        Get
            Return mTransAddVoter(0)
        End Get
        Set(ByVal value As Boolean)
            mTransAddVoter(1) = value
        End Set
    End Property
    ''' <summary>
    ''' The Before and Absent counter flags follow the same pattern as the other Before and Absent
    ''' pairs: two separate arrays with no link between them.
    ''' </summary>
    Property CounterUseBefore As Boolean
        Get
            Return mCounterUseBefore(0)
        End Get
        Set(ByVal value As Boolean)
            mCounterUseBefore(1) = value
        End Set
    End Property
    Property CounterUseAbsent As Boolean
        Get
            Return mCounterUseAbsent(0)
        End Get
        Set(ByVal value As Boolean)
            mCounterUseAbsent(1) = value
        End Set
    End Property
    Property TransPrefAddVoter As TransPrefAddVoterKind
        Get
            Return mTransPrefAddVoter(0)
        End Get
        Set(ByVal value As TransPrefAddVoterKind)
            mTransPrefAddVoter(1) = value
        End Set
    End Property
    ''' <summary>
    ''' This value is derived rather than stored, because the getter combines three settings. The
    ''' setter is independent, so reading back what was set can give a different answer.
    ''' </summary>
    Property AcceptExecuteDay As AcceptExecuteDayKind
        Get
            ' The kind kept in element 0 is reported only while the current AcceptTextExecuteDay
            ' is not Nothing and the current AcceptPlaceExecuteDay is above zero; otherwise NONE
            ' is returned whatever kind was set. Both checks read element 0, so pending values of
            ' those two settings do not count until they become current. For example, with a
            ' current place of 0, any current kind reads as NONE.
            If mAcceptTextExecuteDay(0) Is Nothing OrElse mAcceptPlaceExecuteDay(0) <= 0 Then
                Return AcceptExecuteDayKind.NONE
            Else
                ' For example, with a current place of 5 and a current text that is not Nothing,
                ' the kind in element 0 is returned exactly as stored.
                Return mAcceptExecuteDay(0)
            End If
        End Get
        Set(ByVal value As AcceptExecuteDayKind)
            ' The kind is stored unchanged, without looking at the text or place settings. Setting
            ' a kind other than NONE does not by itself make the getter return it.
            mAcceptExecuteDay(1) = value
        End Set
    End Property
    ''' <summary>
    ''' Values written through this setter always fall in 0..999. The getter returns element 0
    ''' without rechecking it.
    ''' </summary>
    Property AcceptPlaceExecuteDay As Integer
        Get
            Return mAcceptPlaceExecuteDay(0)
        End Get
        Set(ByVal value As Integer)
            ' Negatives become 0, and larger values keep only their last three digits. For
            ' example, -5 gives 0, 1234 gives 234, 999 stays 999, and 1000 gives 0. A result of 0
            ' makes AcceptExecuteDay report NONE once this value is current, so a value that is a
            ' multiple of 1000 switches the execute-day kind off.
            mAcceptPlaceExecuteDay(1) = Math.Max(value, 0) Mod 1000
        End Set
    End Property
    ''' <summary>
    ''' AcceptExecuteDay checks only whether this current value is Nothing. Its content plays no
    ''' part in that check.
    ''' </summary>
    Property AcceptTextExecuteDay As String
        Get
            Return mAcceptTextExecuteDay(0)
        End Get
        Set(ByVal value As String)
            mAcceptTextExecuteDay(1) = value
        End Set
    End Property
    ''' <summary>
    ''' setLoginPasswordOmit saves element 1. The value assigned here is therefore the one written
    ''' to the table, while the getter keeps reporting element 0.
    ''' </summary>
    Property LoginPasswordOmit As Boolean
        Get
            Return mLoginPasswordOmit(0)
        End Get
        Set(ByVal value As Boolean)
            mLoginPasswordOmit(1) = value
        End Set
    End Property
    ''' <summary>
    ''' The setter stores the path text as given, relative or absolute. ErrorLogDirFullPath passes
    ''' the current value through GetFullPath when it is read.
    ''' </summary>
    Property ErrorLogDirPath As String
        Get
            Return mErrorLogDirPath(0)
        End Get
        Set(ByVal value As String)
            mErrorLogDirPath(1) = value
        End Set
    End Property
    ''' <summary>
    ''' The full path is derived from the current ErrorLogDirPath, so a path that has been set but
    ''' is not yet current is not reflected. It is recomputed through GetFullPath on every read and
    ''' is not cached.
    ''' </summary>
    ReadOnly Property ErrorLogDirFullPath As String
        Get
            ' Goes through the ErrorLogDirPath property, so it uses element 0. A path set through
            ' the setter or loaded by getErrorLogDirPath sits in element 1 and is not used here
            ' until it becomes current.
            Return Me.GetFullPath(ErrorLogDirPath)
        End Get
    End Property
    ''' <summary>
    ''' getAcceptReissueAndVote writes element 1 from the table, the same slot this setter writes. A
    ''' later load that finds the row overwrites a value set here that has not been saved.
    ''' </summary>
    Property AcceptReissueAndVote As Boolean
        Get
            Return mAcceptReissueAndVote(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptReissueAndVote(1) = value
        End Set
    End Property
    Property AcceptAbsentDifferentAttr As Boolean
        Get
            Return mAcceptAbsentDifferentAttr(0)
        End Get
        Set(ByVal value As Boolean)
            mAcceptAbsentDifferentAttr(1) = value
        End Set
    End Property
    ''' <summary>
    ''' A number outside the four named members can be set here and is saved as that number.
    ''' getSystemNameKind ignores numbers outside 0 to 3 when it reads them back.
    ''' </summary>
    Property SystemNameKind As SystemNameKindKind
        Get
            Return mSystemNameKind(0)
        End Get
        Set(ByVal value As SystemNameKindKind)
            mSystemNameKind(1) = value
        End Set
    End Property
    ''' <summary>
    ''' If the WKZ10 row with CodeI 100 is missing, getDisregardAfterExecution leaves element 1
    ''' untouched. A value set here then survives that load.
    ''' </summary>
    Property DisregardAfterExecution As Boolean
        Get
            Return mDisregardAfterExecution(0)
        End Get
        Set(ByVal value As Boolean)
            mDisregardAfterExecution(1) = value
        End Set
    End Property
    Property SubtractCountRetuen As Integer
        Get
            Return mSubtractCountRetuen(0)
        End Get
        Set(ByVal value As Integer)
            mSubtractCountRetuen(1) = value
        End Set
    End Property
    ''' <summary>
    ''' setUseReportReasonTotal saves element 1 as DataI 1 or 0. The getter here does not show that
    ''' value until it becomes element 0.
    ''' </summary>
    Property UseReportReasonTotal As Boolean
        Get
            Return mUseReportReasonTotal(0)
        End Get
        Set(ByVal value As Boolean)
            mUseReportReasonTotal(1) = value
        End Set
    End Property
    ''' <summary>
    ''' Setting 2 here saves DataI 2, and loading DataI 2 puts 2 back into element 1. The value
    ''' survives the round trip as a number.
    ''' </summary>
    Property UseAnotherPaperRptVote As Integer
        Get
            Return mUseAnotherPaperRptVote(0)
        End Get
        Set(ByVal value As Integer)
            mUseAnotherPaperRptVote(1) = value
        End Set
    End Property
    Property UseQualifiedRptVote As Boolean
        Get
            Return mUseQualifiedRptVote(0)
        End Get
        Set(ByVal value As Boolean)
            mUseQualifiedRptVote(1) = value
        End Set
    End Property
    Property BeforeShiftAbsence As Boolean
        Get
            Return mBeforeShiftAbsence(0)
        End Get
        Set(ByVal value As Boolean)
            mBeforeShiftAbsence(1) = value
        End Set
    End Property
    ''' <summary>
    ''' While INDIVIDUAL and EXCLUSION keep the numbers 1 and 2, a saved NONE loads back as NONE
    ''' whatever its own number is, because getRateShow maps every other number to NONE.
    ''' </summary>
    Property RateShow As RateShowKind
        Get
            Return mRateShow(0)
        End Get
        Set(ByVal value As RateShowKind)
            mRateShow(1) = value
        End Set
    End Property
    Property ReplaceRetuenText As String
        Get
            Return mReplaceRetuenText(0)
        End Get
        Set(ByVal value As String)
            mReplaceRetuenText(1) = value
        End Set
    End Property
    ''' <summary>
    ''' setReplaceRetuen sends this flag as DataI and the element-1 text of ReplaceRetuenText as
    ''' DataS in one row. Both pending values are written even if only one of them was set.
    ''' </summary>
    Property ReplaceRetuen As Boolean
        Get
            Return mReplaceRetuen(0)
        End Get
        Set(ByVal value As Boolean)
            mReplaceRetuen(1) = value
        End Set
    End Property
    Property ReactivationCount As Integer
        Get
            Return mReactivationCount(0)
        End Get
        Set(ByVal value As Integer)
            mReactivationCount(1) = value
        End Set
    End Property
    ''' <summary>
    ''' setUseReportTempVote and setUseReportRevised each build SQL for their own row only. Saving
    ''' one does not change the stored value of the other.
    ''' </summary>
    Property UseReportTempVote As Boolean
        Get
            Return mUseReportTempVote(0)
        End Get
        Set(ByVal value As Boolean)
            mUseReportTempVote(1) = value
        End Set
    End Property
    Property UseReportRevised As Boolean
        Get
            Return mUseReportRevised(0)
        End Get
        Set(ByVal value As Boolean)
            mUseReportRevised(1) = value
        End Set
    End Property
    Property Revision As Boolean
        Get
            Return mRevision(0)
        End Get
        Set(ByVal value As Boolean)
            mRevision(1) = value
        End Set
    End Property
    ''' <summary>
    ''' RelationSystemCode and RelationHostCode are independent Integers with no range check. Either
    ''' one may be 0 or negative.
    ''' </summary>
    Property RelationSystemCode As Integer
        Get
            Return mRelationSystemCode(0)
        End Get
        Set(ByVal value As Integer)
            mRelationSystemCode(1) = value
        End Set
    End Property
    Property RelationHostCode As Integer
        Get
            Return mRelationHostCode(0)
        End Get
        Set(ByVal value As Integer)
            mRelationHostCode(1) = value
        End Set
    End Property
    Property InvalidProcess As Boolean
        Get
            Return mInvalidProcess(0)
        End Get
        Set(ByVal value As Boolean)
            mInvalidProcess(1) = value
        End Set
    End Property
    Property UseExcelReport As Boolean
        Get
            Return mUseExcelReport(0)
        End Get
        Set(ByVal value As Boolean)
            mUseExcelReport(1) = value
        End Set
    End Property
    ''' <summary>
    ''' Stored regardless of UseExcelReport. Nothing in these properties links the two flags, so
    ''' this one can be True while UseExcelReport is False.
    ''' </summary>
    Property XLSPrevToSave As Boolean
        Get
            Return mXLSPrevToSave(0)
        End Get
        Set(ByVal value As Boolean)
            mXLSPrevToSave(1) = value
        End Set
    End Property
    Property UseFamilyBarcode As Boolean
        Get
            Return mUseFamilyBarcode(0)
        End Get
        Set(ByVal value As Boolean)
            mUseFamilyBarcode(1) = value
        End Set
    End Property
End Class
