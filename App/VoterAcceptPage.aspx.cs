/*
 * Decides, after a voter is looked up on the acceptance page, which alert messages to build and
 * whether to lock the accept button; it also fills the polling-place label and its header.
 * searchVoterShowMessage runs its checks in a fixed order: the hard area restriction, the
 * user-area restriction, the voted-state message, handling of a voter who is not enabled, and then
 * attribute, restore-date, move-date and duplicate-date checks. Each check that fires calls
 * Msg.Show, and its script is appended to the local strMsg through SetAcceptAlertScript. Most exit
 * paths then write strMsg into AppGlobal.Msg.mMsgScript. Early returns stop all later checks, so
 * the order decides which messages can appear together. setPollsNameText runs on its own and
 * shares no state with the message checks.
 */
using System;
using System.Data;
using System.Web.UI;

public partial class VoterAcceptPage : FormBasisAccept
{

    #region "受付確認処理"

    /// <summary>受付エラーメッセージ表示処理</summary>
    private void searchVoterShowMessage(ref FormBasisAcceptBase.InfoVoterState staVoter, ref FormBasisAcceptBase.InfoElectionState[] staElections, ref long lngPersonNumber, ref string strListKindCode, ref DateTime datExecuteDay, ref DataTable datVoteInfo, ref System.Web.UI.WebControls.TextBox txtDate, ref bool isShowMessage)
    {
        // The constant is copied to a local because Msg.Show takes every argument by ref, and a
        // constant cannot be passed by ref.
        string strAcceptText = ACCEPT_TEXT;
        DateTime dtExec;
        DateTime dtNow;
        int intInputDate;
        int intNowDate;
        bool isAll;
        // Accumulates the alert script across every check that fires. It starts empty, so the
        // first SetAcceptAlertScript call builds from nothing.
        string strMsg = string.Empty;
        int i;
        int j;
        int k;
        int l;
        int m;
        int n;
        FormBasisAcceptBase.PeriodKind enmPeriodKindA;
        bool booCheckEnable;
        bool booMessageAllDisenabled;
        bool IdCheckEnable;
        bool IdMessageAllDisenabled;
        FormBasisAcceptBase.PeriodKind enmPeriodKindId;
        bool IbCheckEnable;
        bool IbMessageAllDisenabled;
        FormBasisAcceptBase.PeriodKind enmPeriodKindIb;
        bool IbstCheckEnable;
        bool IbstMessageAllDisenabled;
        FormBasisAcceptBase.PeriodKind enmPeriodKindIbst;
        bool blnDateCheckResult;
        bool blnCheckDate;
        ConstituencyUser objUser;
        string strSetArea;
        string[] strMessageNames;
        bool isAllDis;
        string strPollsName;
        string strPollsPlaceName;
        string strCountingNumber;
        string[] strGroupAcceptNames;
        string votedMessage;
        // The page is held in a local because Show takes the control by ref, and `this` cannot be
        // passed by ref in a class.
        Control ctlPage = this;
        MessageID enmMessageId;
        FormBasisAcceptBase.PeriodKind enmKind;
        ChangeCodeKind00 enmChangeKind;
        TerminalSetting objTerminal;
        string strPlaceCode;
        string strAcceptName;
        string strJoinedNames;
        int intIndex;
        object objRestore;
        string strRestoreDate;
        SystemSetting objSystem;
        DateTime dtTransDate;
        int intTransDate;

        // Hard area restriction: the button is locked and the method returns whatever
        // isShowMessage is. Messages are built only when isShowMessage is true. A RestrictAccept
        // value outside the three cases adds no message but still locks the button.
        if (staVoter.HasRestrictAccept)
        {
            if (isShowMessage)
            {
                switch (staVoter.RestrictAccept)
                {
                    case FormBasisAcceptBase.PeriodKind.WardNameOneAccept:
                        // The ward name for the voter's polls code becomes the argument of M1120,
                        // together with the accept text.
                        strPollsName = MstConstituency.GetWardNameFromPolls(ref staVoter.CodePolls);
                        enmMessageId = MessageID.M1120;
                        AppGlobal.Msg.Show(ref ctlPage, ref enmMessageId, ref strAcceptText, ref strPollsName);
                        strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                        break;
                    case FormBasisAcceptBase.PeriodKind.CountingNameOneAccept:
                        strCountingNumber = MstConstituency.GetCountingNameFromPolls(ref staVoter.CodePolls);
                        enmMessageId = MessageID.M1120;
                        AppGlobal.Msg.Show(ref ctlPage, ref enmMessageId, ref strAcceptText, ref strCountingNumber);
                        strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                        break;
                    case FormBasisAcceptBase.PeriodKind.BothAccept:
                        strMessageNames = MstConstituency.GetCanAcceptNames(ref staVoter.CodePolls);
                        enmMessageId = MessageID.M1110;
                        // The terminal's accept place code is copied into a local for the by-ref
                        // call and then written back, so any change GetAcceptName makes reaches
                        // the terminal setting.
                        objTerminal = AppGlobal.Terminal;
                        strPlaceCode = objTerminal.AcceptPlaceCode;
                        strAcceptName = MstConstituency.GetAcceptName(ref strPlaceCode);
                        objTerminal.AcceptPlaceCode = strPlaceCode;
                        // Names of the places that can accept are joined with a middle dot. For
                        // example, the names A and B become "A・B" in the M1110 message.
                        strJoinedNames = string.Join("・", strMessageNames);
                        AppGlobal.Msg.Show(ref ctlPage, ref enmMessageId, ref strAcceptName, ref strAcceptText, ref strJoinedNames);
                        strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                        break;
                }
            }
            // The lock is set after the switch, so it applies even when no message was requested.
            mLockAcceptButton = true;
            AppGlobal.Msg.mMsgScript = strMsg;
            return;
        }

        // User-ID restriction. This reads the page's VoterState, not staVoter. The method returns
        // in every case, so none of the later checks run for such a voter.
        if (staVoter.UserIDRestrictAccept)
        {
            objUser = new ConstituencyUser();
            strSetArea = string.Empty;    // 来所者の投票区を返す
            // GetVoterArea fills strSetArea by ref, and that area is shown in M1130. When it
            // returns false, mMsgScript is left untouched and the button stays unlocked.
            if (objUser.GetVoterArea(VoterState.CodePolls, ref AppGlobal.DB, ref strSetArea))
            {
                enmMessageId = MessageID.M1130;
                AppGlobal.Msg.Show(ref ctlPage, ref enmMessageId, ref strAcceptText, ref strSetArea);
                strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                mLockAcceptButton = true;
                AppGlobal.Msg.mMsgScript = strMsg;
            }
            return;
        }

        // 投票済み情報のメッセージを表示
        votedMessage = searchVoterShowMessage_GetVotedState(ref staVoter, ref staElections, ref datVoteInfo);
        // A non-empty voted-state message is shown as M10 but does not end the method, so later
        // checks can append more alerts after it.
        if (!string.IsNullOrEmpty(votedMessage))
        {
            if (isShowMessage)
            {
                enmMessageId = MessageID.M10;
                AppGlobal.Msg.Show(ref ctlPage, ref votedMessage, ref enmMessageId);
                strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
            }
        }

        // Computed once and reused by both the not-enabled branch and the later split between no
        // usable election and the date checks.
        isAllDis = checkAllElectionDisenabled(ref staElections);

        // For a voter who is not enabled, the three area kinds are tested with HasKind in the
        // order ward, counting, group. The first match shows its message, locks the button and
        // returns.
        if (staVoter.IsVoterEnabled == false)
        {
            enmKind = FormBasisAcceptBase.PeriodKind.WardNameOneAccept;
            if (staVoter.HasKind(ref enmKind))
            {
                if (isShowMessage)
                {
                    strPollsName = MstConstituency.GetWardNameFromPolls(ref staVoter.CodePolls);
                    enmMessageId = MessageID.M1120;
                    AppGlobal.Msg.Show(ref ctlPage, ref enmMessageId, ref strAcceptText, ref strPollsName);
                    strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                }
                mLockAcceptButton = true;
                AppGlobal.Msg.mMsgScript = strMsg;
                return;
            }

            enmKind = FormBasisAcceptBase.PeriodKind.CountingNameOneAccept;
            if (staVoter.HasKind(ref enmKind))
            {
                if (isShowMessage)
                {
                    strPollsPlaceName = MstConstituency.GetCountingNameFromPolls(ref staVoter.CodePolls);
                    enmMessageId = MessageID.M1120;
                    AppGlobal.Msg.Show(ref ctlPage, ref enmMessageId, ref strAcceptText, ref strPollsPlaceName);
                    strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                }
                mLockAcceptButton = true;
                AppGlobal.Msg.mMsgScript = strMsg;
                return;
            }

            enmKind = FormBasisAcceptBase.PeriodKind.BothAccept;
            if (staVoter.HasKind(ref enmKind))
            {
                if (isShowMessage)
                {
                    strGroupAcceptNames = MstConstituency.GetCanAcceptNames(ref staVoter.CodePolls);
                    enmMessageId = MessageID.M1110;
                    objTerminal = AppGlobal.Terminal;
                    strPlaceCode = objTerminal.AcceptPlaceCode;
                    strAcceptName = MstConstituency.GetAcceptName(ref strPlaceCode);
                    objTerminal.AcceptPlaceCode = strPlaceCode;
                    strJoinedNames = string.Join("・", strGroupAcceptNames);
                    AppGlobal.Msg.Show(ref ctlPage, ref enmMessageId, ref strAcceptName, ref strAcceptText, ref strJoinedNames);
                    strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                }
                mLockAcceptButton = true;
                AppGlobal.Msg.mMsgScript = strMsg;
                return;
            }

            // When the screen needs an election and checkAllElectionDisenabled did not report all
            // disabled, isAll is recomputed as "no election has ShowEnabledState". For example,
            // three elections all with ShowEnabledState false give isAll true, so the all-disabled
            // message is shown and the method returns without locking the button.
            if (acceptNeedSelectElection()) // 選挙が必要なら
            {
                isAll = isAllDis;
                if (!isAllDis)
                {   // 移動した時（仮に切替元の選挙が使用不可の場合）
                    isAll = true;
                    for (i = 0; i <= staElections.Length - 1; i++)
                    {
                        if (staElections[i].ShowEnabledState)
                        {
                            isAll = false;
                            break;
                        }
                    }
                }

                if (isAllDis || isAll)
                {
                    if (isShowMessage)
                    {
                        searchVoterShowMessage_ShowAllDisenabledMessage();
                        strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                    }
                    AppGlobal.Msg.mMsgScript = strMsg;
                    return;
                }
            }

            // The `|` operator evaluates both sides, so acceptNeedSelectElection is called again
            // even when isAllDis is true. A not-enabled voter continues past this point only when
            // an election is needed and at least one election is usable.
            if (isAllDis | acceptNeedSelectElection() == false)
            {
                AppGlobal.Msg.mMsgScript = strMsg;
                return;
            }
        }


        // 選挙なし
        if (isAllDis)
        {
            // When all elections are disabled, only the all-disabled message can appear, and only
            // if the screen needs an election. None of the date checks below run.
            if (acceptNeedSelectElection())
            {
                if (isShowMessage)
                {
                    searchVoterShowMessage_ShowAllDisenabledMessage();
                    strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                }
            }

            AppGlobal.Msg.mMsgScript = strMsg;
        }
        else
        {
            // Attribute codes "2" and "5" lead to the same M51 message, but only on the listed
            // screen kinds. Any other attribute code adds nothing here.
            if (string.Equals(staVoter.CodeAttribute, "2"))
            {
                if ((FormIndexOperate.Is投票受付(Index)
                   | FormIndexOperate.Is入場券再発行(Index)
                   | Index == 400    // 即時交付
                   | FormIndexOperate.Is不在交付(Index)))
                {
                    if (isShowMessage)
                    {
                        enmMessageId = MessageID.M51;
                        AppGlobal.Msg.Show(ref ctlPage, ref enmMessageId);
                        strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                    }
                }
            }
            else if (string.Equals(staVoter.CodeAttribute, "5"))
            {
                if ((FormIndexOperate.Is投票受付(Index)
                   | FormIndexOperate.Is入場券再発行(Index)
                   | Index == 400    // 即時交付
                   | FormIndexOperate.Is不在交付(Index)))
                {
                    if (isShowMessage)
                    {
                        enmMessageId = MessageID.M51;
                        AppGlobal.Msg.Show(ref ctlPage, ref enmMessageId);
                        strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                    }
                }
            }

            // The input date falls back to today's date whenever GetInputDate returns
            // DateTime.MinValue.
            dtNow = NowDateTime.Date;
            dtExec = GetInputDate(ref txtDate);
            if (DateTime.Compare(dtExec, DateTime.MinValue) == 0)
            {
                dtExec = dtNow;
            }

            // Both dates are converted to integers so they can be compared directly with the
            // integer move dates returned by GetMoveDate.
            intNowDate = DateToInteger(ref dtNow);
            intInputDate = DateToInteger(ref dtExec);
            // Starts true and is cleared once any election is enabled both for the voter and by
            // its own date. It later gates every M1100 move message.
            blnDateCheckResult = true;

            for (j = 0; j <= staElections.Length - 1; j++)
            {
                booMessageAllDisenabled = false;
                enmPeriodKindA = default(FormBasisAcceptBase.PeriodKind);
                intIndex = Index;
                // The voter-side check reports through ref outputs. Index is a property, so it is
                // copied to a local for the by-ref call and written back, because the callee may
                // change it and later checks read it.
                booCheckEnable = staVoter.IsDateEnabled(staElections[j].Election.WorkKindCode, ref intInputDate, ref booMessageAllDisenabled, ref enmPeriodKindA, ref intIndex);
                Index = intIndex;

                if (booCheckEnable == false)
                {
                    // Even when the voter-side date check fails, the period kind it reported can
                    // still make the voter enabled through IsVoterEnabledSpecialCase.
                    booCheckEnable = IsVoterEnabledSpecialCase(ref enmPeriodKindA);
                }

                if (booCheckEnable && staElections[j].IsDateEnabled(ref intInputDate))
                {
                    blnDateCheckResult = false;
                }
            }

            // int.MinValue marks "no restore date". When a restore date exists, M12 is shown with
            // that date once, at the first election that is not date-enabled; the break stops
            // repeats.
            if (staVoter.Restore != int.MinValue)
            {
                for (k = 0; k <= staElections.Length - 1; k++)
                {
                    if (staElections[k].IsDateEnabled(ref intInputDate) == false)
                    {
                        if (isShowMessage)
                        {
                            enmMessageId = MessageID.M12;
                            // Restore is boxed into an object because GetDateIntJP takes an object
                            // by ref.
                            objRestore = staVoter.Restore;
                            strRestoreDate = GetDateIntJP(ref objRestore);
                            AppGlobal.Msg.Show(ref ctlPage, ref enmMessageId, ref strRestoreDate);
                            strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                        }
                        break;
                    }
                }
            }


            // M50 is shown once when the move-in date is earlier than either the input date or
            // today, and at least one election is an Odd_MainElection.
            if (acceptNeedSelectElection())
            {
                enmChangeKind = ChangeCodeKind00.chgMoveAreaIn;
                if (staVoter.HasMoved(ref enmChangeKind))
                {
                    enmChangeKind = ChangeCodeKind00.chgMoveAreaIn;
                    l = staVoter.GetMoveDate(ref enmChangeKind);
                    // Both comparisons are evaluated, and either one is enough. For example, a
                    // move-in date earlier than today passes even when the input date is earlier
                    // still.
                    if (l < intInputDate | l < intNowDate)
                    {
                        for (m = 0; m <= staElections.Length - 1; m++)
                        {
                            if (staElections[m].Election.WorkKindCode == ElectionWorkKind.Odd_MainElection)
                            {
                                if (isShowMessage)
                                {
                                    enmMessageId = MessageID.M50;
                                    AppGlobal.Msg.Show(ref ctlPage, ref enmMessageId);
                                    strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                                }
                                break;
                            }
                        }
                    }
                }
            }

            // Move-date checks run only for voters without a restore date. blnCheckDate is shared
            // by the move-in, move-area and move-window blocks, so once one block clears it, the
            // later blocks cannot show M1100.
            if ((acceptNeedSelectElection() && staVoter.Restore == int.MinValue))
            {
                blnCheckDate = true;

                // 転出入者の投票区で 転出入日 > 投票日
                enmChangeKind = ChangeCodeKind00.chgMoveAreaIn;
                if (staVoter.HasMoved(ref enmChangeKind))
                {
                    enmChangeKind = ChangeCodeKind00.chgMoveAreaIn;
                    // j is reused here to hold the move-in date, and k is reused as the loop
                    // counter below.
                    j = staVoter.GetMoveDate(ref enmChangeKind);
                    // If the move date is before the input date, the elections are scanned for one
                    // that clears the flag. If the move date is on or after the input date, the
                    // flag is cleared directly.
                    if (j < intInputDate)
                    {
                        for (k = 0; k <= staElections.Length - 1; k++)
                        {
                            IdMessageAllDisenabled = false;

                            enmPeriodKindId = default(FormBasisAcceptBase.PeriodKind);
                            intIndex = Index;
                            IdCheckEnable = staVoter.IsDateEnabled(staElections[k].Election.WorkKindCode, ref intInputDate, ref IdMessageAllDisenabled, ref enmPeriodKindId, ref intIndex);
                            Index = intIndex;

                            // In C# `&&` binds tighter than `|`, so this reads as (IdCheckEnable
                            // and Odd_MainElection) or AutumnMainElection. An AutumnMainElection
                            // clears the flag whatever IdCheckEnable is.
                            if (IdCheckEnable && staElections[k].Election.WorkKindCode == ElectionWorkKind.Odd_MainElection | staElections[k].Election.WorkKindCode == ElectionWorkKind.AutumnMainElection)
                            {
                                blnCheckDate = false;
                                break;
                            }
                        }

                    }
                    else if (j >= intInputDate)
                    {
                        blnCheckDate = false;
                    }

                    // M1100 is shown and the method returns only when no election cleared
                    // blnCheckDate and no election passed the earlier combined date check.
                    if ((blnCheckDate & blnDateCheckResult))
                    {
                        if (isShowMessage)
                        {
                            enmMessageId = MessageID.M1100;
                            AppGlobal.Msg.Show(ref ctlPage, ref enmMessageId);
                            strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                        }
                        AppGlobal.Msg.mMsgScript = strMsg;
                        return;
                    }
                }

                // 転居者の投票区で 転居日 > 投票日
                enmChangeKind = ChangeCodeKind00.chgMoveArea;
                // For a change of area, only an AutumnMainElection that the voter is date-enabled
                // for clears the flag.
                if (staVoter.HasMoved(ref enmChangeKind))
                {
                    enmChangeKind = ChangeCodeKind00.chgMoveArea;
                    // k is reused to hold the move-area date.
                    k = staVoter.GetMoveDate(ref enmChangeKind);
                    if (k < intInputDate)
                    {
                        for (l = 0; l <= staElections.Length - 1; l++)
                        {
                            IbMessageAllDisenabled = false;
                            enmPeriodKindIb = default(FormBasisAcceptBase.PeriodKind);
                            intIndex = Index;
                            IbCheckEnable = staVoter.IsDateEnabled(staElections[l].Election.WorkKindCode, ref intInputDate, ref IbMessageAllDisenabled, ref enmPeriodKindIb, ref intIndex);
                            Index = intIndex;

                            if (IbCheckEnable && staElections[l].Election.WorkKindCode == ElectionWorkKind.AutumnMainElection)
                            {
                                blnCheckDate = false;
                                break;
                            }

                        }
                    }
                    else if (k >= intInputDate)
                    {
                        blnCheckDate = false;
                    }

                    if ((blnCheckDate && blnDateCheckResult))
                    {
                        if (isShowMessage)
                        {
                            enmMessageId = MessageID.M1100;
                            AppGlobal.Msg.Show(ref ctlPage, ref enmMessageId);
                            strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                        }
                        AppGlobal.Msg.mMsgScript = strMsg;
                        return;
                    }
                }

                // The move-window kind follows the same rule as the move-area block, and it is the
                // last chance for M1100.
                enmChangeKind = ChangeCodeKind00.chgMoveWindow;
                if (staVoter.HasMoved(ref enmChangeKind))
                {
                    enmChangeKind = ChangeCodeKind00.chgMoveWindow;
                    // m is reused to hold the move-window date.
                    m = staVoter.GetMoveDate(ref enmChangeKind);
                    if (m < intInputDate)
                    {
                        for (n = 0; n <= staElections.Length - 1; n++)
                        {
                            IbstMessageAllDisenabled = false;
                            enmPeriodKindIbst = default(FormBasisAcceptBase.PeriodKind);
                            intIndex = Index;
                            IbstCheckEnable = staVoter.IsDateEnabled(staElections[n].Election.WorkKindCode, ref intInputDate, ref IbstMessageAllDisenabled, ref enmPeriodKindIbst, ref intIndex);
                            Index = intIndex;

                            if (IbstCheckEnable && staElections[n].Election.WorkKindCode == ElectionWorkKind.AutumnMainElection)
                            {
                                blnCheckDate = false;
                                break;
                            }

                        }
                    }
                    else if (m >= intInputDate)
                    {
                        blnCheckDate = false;
                    }

                    if ((blnCheckDate && blnDateCheckResult))
                    {
                        if (isShowMessage)
                        {
                            enmMessageId = MessageID.M1100;
                            AppGlobal.Msg.Show(ref ctlPage, ref enmMessageId);
                            strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                        }
                        AppGlobal.Msg.mMsgScript = strMsg;
                        return;
                    }
                }

            }


            // 受付日が作業日と一台の場合、以下の画面以外はメッセージを出さない
            // 投票受付 投票受付修正 入場券再出力 不在交付
            if ((FormIndexOperate.Is投票受付(Index) || FormIndexOperate.Is入場券再発行(Index) || FormIndexOperate.Is不在交付(Index)))
            {
                // The duplicate-date check needs the system switch AcceptTransMessage and an
                // enabled VoterState on the page.
                if (AppGlobal.System.AcceptTransMessage && VoterState.IsVoterEnabled)
                {
                    if (!acceptNeedSelectElection() || !isAllDis)
                    {
                        objSystem = AppGlobal.System;
                        // The system's transfer date is copied to a local for the by-ref
                        // conversion and then written back to the setting.
                        dtTransDate = objSystem.AcceptTransDate;
                        intTransDate = DateToInteger(ref dtTransDate);
                        objSystem.AcceptTransDate = dtTransDate;
                        // M11 is shown when the page's VoterState reports that the integer
                        // transfer date is a duplicate date.
                        if (VoterState.IsDoubleDate(ref intTransDate))
                        {
                            if (isShowMessage)
                            {
                                enmMessageId = MessageID.M11;
                                AppGlobal.Msg.Show(ref ctlPage, ref enmMessageId);
                                strMsg = AppGlobal.Msg.SetAcceptAlertScript(strMsg, AppGlobal.Msg.mMsgScript, "");
                            }
                        }
                    }
                }
            }

            //-- メッセージの配置処理 --

            AppGlobal.Msg.mMsgScript = strMsg;
        }
    }

    #endregion

    /// <devdoc>
    ///	投票所名を表示する
    /// </devdoc>
    private void setPollsNameText(ref string strCode)
    {

        // The header starts as the polls-name header unless SHOW_POLLING_PLACE asks for the
        // polling place name.
        bool showHeaderPolls = !SHOW_POLLING_PLACE;
        string name = string.Empty;

        // When configured, the polling place name is tried first. A non-blank result keeps the
        // polling-place header.
        if (SHOW_POLLING_PLACE && !string.IsNullOrEmpty(strCode))
        {
            name = MstConstituency.GetPollsPlaceName(ref strCode).Trim();
            if (!string.IsNullOrEmpty(name))
            {
                showHeaderPolls = false;
            }
        }

        // The code falls back to the polls name when the place name is blank or not requested, and
        // then switches the header to the polls-name header. For example, with SHOW_POLLING_PLACE
        // true, a blank place name and a polls name X, the label shows X under the polls-name
        // header.
        if (string.IsNullOrEmpty(name) && !string.IsNullOrEmpty(strCode))
        {
            name = MstConstituency.GetPollsName(ref strCode).Trim();
            if (!string.IsNullOrEmpty(name))
            {
                showHeaderPolls = true;
            }
        }

        // An empty code leaves the label empty, and the header then follows only the initial
        // SHOW_POLLING_PLACE setting.
        lblPollsName.Text = name;

        if (showHeaderPolls)
        {
            lblHPollsName.Text = HEADER_TEXT_POLLS_NAME;
        }
        else
        {
            lblHPollsName.Text = HEADER_TEXT_POLLING_PLACE_NAME;
        }
    }
}
