' Fills the page's detail labels for one voter: the attribute text, a sorted list of ticket events
' (reissue, inquiry, return) from the ticket table, and a change history from the change rows. The
' change history can include a block with the move-destination address, and its colour shows
' whether any change row removes the right to vote. Lines in each list are joined with "<br />".
' Any exception is shown in an error box and makes the function return False, so labels filled
' before the failure keep their new text.
Imports System.Web.SessionState

Partial Public Class Accept
    Implements IRequiresSessionState

#Region "フィールド"

#End Region

#Region "表示"

    ''' <summary>
    ''' 検索結果を表示します。
    ''' </summary>
    ''' <param name="datVoter">選挙人データ（１行分）</param>
    ''' <param name="datChanges">選挙人異動データテーブル</param>
    ''' <param name="datTicket">再発行（問い合わせ／返戻）データテーブル</param>
    ''' <returns>成功した時＝True, 失敗した時＝False</returns>
    Private Function showDataDetails( _
        ByRef datVoter As DataRow, _
        ByRef datChanges As DataTable, _
        ByRef datTicket As DataTable _
    ) As Boolean

        ' Stays True unless the Catch block runs.
        Dim functionReturnValue As Boolean = True

        Dim DateString As String
        Dim sGengou As String = String.Empty
        Dim DateValue As Date
        ' Era-based Japanese date pattern, passed to the formatting helpers for every date shown
        ' here.
        Const DateForm As String = "gyy.MM.dd"

        Dim strIndent As String
        Dim datZipCode As String
        Dim datAddress1 As String
        Dim datAddress2 As String

        Dim datAddressMode As Boolean

        '置換文字
        Dim spaceString As String = String.Empty.PadLeft(DateForm.Length, "*"c)

        Try

            ''属性コード
            lblAttribute.Text = GetString(datVoter("選挙人属性T"))

            If GetString(datVoter("選挙人属性")).Equals("4") = True Then
            End If

            Dim listState As ArrayList
            Dim i1 As Integer
            Dim i2 As Integer

            ''再発行理由
            If datTicket.Rows.Count > 0 Then
                listState = New ArrayList
                If GetString(datTicket.Rows(0).Item("入場券再発行理由")).Length > 0 Then
                    DateValue = GetDate(datTicket.Rows(0).Item("入場券再発行日"))
                    ' Comparing with Nothing compares with the default Date value, so only a date
                    ' later than that default is formatted. Otherwise the reissue line keeps the
                    ' asterisk placeholder.
                    If DateValue > Nothing Then
                        DateString = AppGlobal.Format.ToJP(DateValue, DateForm, EraNameTextKind.UPPER)
                    Else
                        DateString = spaceString
                    End If
                    ' Here sGengou holds the reason text shown inside the parentheses, not an era
                    ' name.
                    sGengou = GetString(datTicket.Rows(0).Item("入場券再発行理由T"))
                    listState.Add(String.Concat(DateString, " 再発行(", sGengou, ")"))
                End If
                ''問い合わせ
                DateValue = GetDate(datTicket.Rows(0).Item("問い合わせ日"))
                ' An inquiry line is added only when its date exists, and it has no placeholder
                ' form.
                If DateValue > Nothing Then
                    DateString = AppGlobal.Format.ToJP(DateValue, DateForm, EraNameTextKind.UPPER)
                    listState.Add(String.Concat(DateString, " 問い合わせ"))
                End If

                '入場券返送理由
                If GetString(datTicket.Rows(0).Item("入場券返送理由")).Length > 0 Then
                    DateValue = GetDate(datTicket.Rows(0).Item("入場券返送日"))
                    If DateValue > Nothing Then
                        DateString = AppGlobal.Format.ToJP(DateValue, DateForm, EraNameTextKind.UPPER)
                    Else
                        DateString = spaceString
                    End If
                    sGengou = GetString(datTicket.Rows(0).Item("入場券返送理由T"))
                    ' Unlike the reissue line, a return line with no date is dropped rather than
                    ' shown with asterisks.
                    If DateString <> String.Empty.PadLeft(DateForm.Length, "*"c) Then
                        listState.Add(String.Concat(DateString, " 返戻(", sGengou, ")"))
                    End If
                End If
                ' The default comparer sorts the whole strings, so lines come out in the order of
                ' their leading date text.
                listState.Sort()

                ' The label is cleared and then rebuilt, with a line break before every entry
                ' except the first.
                lblTicketState.Text = String.Empty
                For i1 = 0 To listState.Count - 1
                    '改行
                    If i1 > 0 Then
                        lblTicketState.Text &= "<br />"
                    End If
                    '表示
                    lblTicketState.Text &= listState.Item(i1).ToString
                Next
            End If

            ''選挙人の異動フラグメント
            If datChanges.Rows.Count > 0 Then

                '異動先住所

                '郵便番号
                datZipCode = GetString(datVoter("異動先郵便番号")).Trim
                ' A code without a hyphen gets one after its third character when it has 5 or 7
                ' characters, e.g. "1234567" becomes "123-4567" and "12345" becomes "123-45".
                ' Other lengths are left as they are.
                If datZipCode.IndexOf("-"c) < 0 Then
                    Select Case datZipCode.Length
                        Case 5, 7
                            datZipCode = String.Concat(datZipCode.Substring(0, 3), "-", datZipCode.Substring(3, datZipCode.Length - 3))
                    End Select
                End If
                '住所１
                datAddress1 = GetString(datVoter("異動先住所１")).Trim
                '住所２
                datAddress2 = GetString(datVoter("異動先住所２")).Trim

                datAddressMode = False
                ' The address block is used only if at least one of the three parts is non-empty.
                If datZipCode.Length > 0 Or datAddress1.Length > 0 Or datAddress2.Length > 0 Then
                    datAddressMode = True
                End If

                '選挙権が有る表示
                Dim rsltColor As System.Drawing.Color

                listState = New ArrayList

                ' The colour starts as "can vote". Once a row switches it to "cannot vote", the
                ' check below is skipped for the rest of the rows, so it never switches back.
                rsltColor = PERSONAL_CHANGE_CANVOTE
                For i1 = 0 To datChanges.Rows.Count - 1
                    '異動年月日(元号)
                    DateString = GetDateIntJP(datChanges.Rows(i1).Item("異動日"), DateForm, EraNameTextKind.UPPER)
                    ' A missing change date becomes the asterisk placeholder, so the name still
                    ' lines up after it.
                    If DateString.Length < 1 Then
                        DateString = spaceString
                    End If
                    '名称
                    sGengou = GetString(datChanges.Rows(i1).Item("名称"))
                    '表示追加
                    listState.Add(String.Concat(DateString, " ", sGengou))

                    '選挙権が有ります。
                    If rsltColor = PERSONAL_CHANGE_CANVOTE Then
                        ' Kind 0 (registration) and kind 1 (correction) rows map the reason code
                        ' through different lookups. Any other kind leaves the colour unchanged.
                        Select Case GetInteger(datChanges.Rows(i1).Item("異動事由種別"))

                            '登録
                            Case 0

                                ' Death, loss of nationality, declaration of disappearance and
                                ' official deletion mark the voter as unable to vote.
                                Select Case ChangeCode.GetChangeKind00(datChanges.Rows(i1).Item("異動事由コード"))
                                    Case ChangeCodeKind00.死亡,
                                            ChangeCodeKind00.国籍喪失,
                                            ChangeCodeKind00.失踪宣告,
                                            ChangeCodeKind00.職権消除
                                        rsltColor = PERSONAL_CHANGE_CANNTVOTE
                                    Case Else

                                End Select

                            '修正
                            Case 1

                                ' 通常 and 国民投票 lists map their codes through different
                                ' tables. Rows from any other list kind never change the colour.
                                Select Case GetListKind(datChanges.Rows(i1).Item("名簿区分"))

                                    Case ElectionListKind.通常

                                        ' For ordinary lists, these correction codes also remove
                                        ' the vote.
                                        Select Case ChangeCode.GetChangeKind01(datChanges.Rows(i1).Item("異動事由コード"))
                                            Case ChangeCodeKind01.十一条,
                                                    ChangeCodeKind01.誤載,
                                                    ChangeCodeKind01.新住所地,
                                                    ChangeCodeKind01.四ヶ月抹消,
                                                    ChangeCodeKind01.在外移転
                                                rsltColor = PERSONAL_CHANGE_CANNTVOTE
                                            Case Else

                                        End Select

                                    Case ElectionListKind.国民投票

                                        ' Referendum lists use their own code table, with a
                                        ' separate set of removing codes.
                                        Select Case ChangeCode.GetChangeKind91(datChanges.Rows(i1).Item("異動事由コード"))
                                            Case ChangeCodeKind91.四条,
                                                    ChangeCodeKind91.誤載,
                                                    ChangeCodeKind91.他市登録
                                                rsltColor = PERSONAL_CHANGE_CANNTVOTE
                                            Case Else

                                        End Select

                                End Select

                            Case Else

                        End Select
                    End If

                    ' The two arrays are read in parallel: a row matches when its kind equals the
                    ' kind at index i2 and its code equals the code at the same index. The block
                    ' is inserted right after the first matching row.
                    If datAddressMode Then
                        For i2 = 0 To CHANGE_KIND_SHOW_MOVEADDRESS.Length - 1
                            If CHANGE_KIND_SHOW_MOVEADDRESS(i2) = GetInteger(datChanges.Rows(i1).Item("異動事由種別")) Then
                                If CHANGE_CODE_SHOW_MOVEADDRESS(i2) = GetInteger(datChanges.Rows(i1).Item("異動事由コード")) Then
                                    ' The header gets one leading space and the address lines get
                                    ' two, so the block reads as nested under the change it
                                    ' follows.
                                    strIndent = " "
                                    listState.Add(String.Concat(strIndent, "(異動先)"))
                                    strIndent &= " "
                                    If datZipCode.Length > 0 Then
                                        listState.Add(String.Concat(strIndent, "〒", datZipCode))
                                    End If
                                    If datAddress1.Length > 0 Then
                                        listState.Add(String.Concat(strIndent, datAddress1))
                                    End If
                                    If datAddress2.Length > 0 Then
                                        listState.Add(String.Concat(strIndent, datAddress2))
                                    End If
                                    ' Turning the mode off means the address block appears at most
                                    ' once, even if later rows also match.
                                    datAddressMode = False
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                Next

                ' Each change line is HTML-encoded before "<br />" is added, so the markup in
                ' names and addresses is shown as text.
                lblChangeState.Text = String.Empty
                For i1 = 0 To listState.Count - 1
                    '改行
                    If i1 > 0 Then
                        lblChangeState.Text &= "<br />"
                    End If
                    '表示
                    lblChangeState.Text &= System.Web.HttpUtility.HtmlEncode(listState.Item(i1).ToString)
                Next
                ' One colour applies to the whole label, reflecting whether any row switched it to
                ' "cannot vote".
                lblChangeState.ForeColor = rsltColor

                i2 = 0

            End If

        Catch ex As Exception
            ' The message is shown for the current user, and the False result tells the caller
            ' that the display did not finish.
            ShowErrorBox(AppGlobal.User, "検索結果の表示中にエラーが発生しました。", ex)
            functionReturnValue = False
        End Try
        Return functionReturnValue
    End Function

#End Region

End Class
