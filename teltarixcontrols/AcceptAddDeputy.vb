' Builds a JSON string in gJsStr that gives the client three things: the deputy-reason choices,
' the distinct assistant-name pairs for the owner's execute day, and which reason and names start
' out selected. Reason choices come from the owner's Mst代理事由コード array. Name pairs come from a
' query over 投票情報 joined to 選挙情報, filtered in memory by the owner's KeyExecuteDay. Selected values
' come from the owner first and fall back to the first non-cancelled row of datVoteInfo. Errors
' are reported through ShowErrorBox rather than rethrown here.
Imports System.Web.Script.Serialization

Partial Public Class AcceptAddDeputy
    Inherits FormBasis


    Private Const MAX_LENGTH As Integer = 80


    ''' <summary>
    ''' Stays empty until the constructor reaches its last line, and is meant for the client. It is
    ''' a JSON object with the keys SelectedReason, SelectedName1, SelectedName2, DeputyReason and
    ''' DeputyName.
    ''' </summary>
    Public gJsStr As String = String.Empty
    Private mOwner As FormBasisAccept
    Private mEnabled As Boolean
    ''' <summary>
    ''' When frmOwner is Nothing the whole lookup is skipped, and the JSON carries empty selections
    ''' and empty DeputyReason and DeputyName lists.
    ''' </summary>
    Public Sub New(ByRef datVoteInfo As DataTable, ByRef frmOwner As FormBasisAccept)

        ' シリアライズするオブジェクトのインスタンス,hashtableを作成
        Me.mOwner = frmOwner
        Dim js As JavaScriptSerializer
        Dim deputyCode As String
        Dim objhashtable As New Hashtable
        Dim deputy_dat As New List(Of DeputyReason)
        Dim dNameDeputy = New List(Of NameDeputy)
        Dim work1 As New ArrayList
        Dim work2 As New ArrayList

        Dim selected_deputy_reason As String = String.Empty
        Dim selected_deputy_name1 As String = String.Empty
        Dim selected_deputy_name2 As String = String.Empty


        If frmOwner IsNot Nothing Then

            Try
                deputyCode = Me.mOwner.DeputyCode               '代理事由コード格納
                If deputyCode Is Nothing Then deputyCode = String.Empty
                ' A Nothing or empty owner code falls back to the 代理事由 of the first datVoteInfo
                ' row that has a reason and no 取消日時. If no row qualifies, the code stays empty.
                If deputyCode.Length() < 1 Then
                    Dim datDeputy() As DataRow = datVoteInfo.Select("[代理事由] IS NOT NULL AND [取消日時] IS NULL")
                    If datDeputy.Length() > 0 Then
                        deputyCode = Me.GetString(datDeputy(0)("代理事由"))
                    End If

                End If

                ' Every master entry is added to the choice list in array order. The selected text
                ' is the Text of the matching entry, and if several entries share the code, the
                ' last one wins.
                For i As Integer = 0 To Me.mOwner.Mst代理事由コード.Length() - 1
                    If Me.mOwner.Mst代理事由コード(i).Code.Equals(deputyCode) Then
                        selected_deputy_reason = Me.mOwner.Mst代理事由コード(i).Text
                    End If
                    deputy_dat.Add(New DeputyReason With {.KeyCode = Me.mOwner.Mst代理事由コード(i).Code, .a = Me.mOwner.Mst代理事由コード(i).Text})
                Next

                '代理補助者は投票情報テーブルより取得するが、投票選挙IDは投票受付選挙で表示されている
                Dim strSql As String
                Dim tblDeputy As DataTable
                Dim expError As MessageDialogErrorException
                ' The query is not restricted by election or date. It returns every distinct
                ' execute-day and name pair, ordered by day and then by name１, and the match to
                ' KeyExecuteDay is made row by row below.
                strSql = "SELECT DISTINCT " _
                    & "e.[執行日]," _
                    & "w.[代理補助者氏名１]," _
                    & "w.[代理補助者氏名２] " _
                    & "FROM [投票情報] w " _
                    & "INNER JOIN [選挙情報] e ON w.[選挙ID]=e.[ID] " _
                    & "ORDER BY e.[執行日]ASC,w.[代理補助者氏名１]ASC;"

                tblDeputy = Nothing
                expError = Nothing
                Try
                    tblDeputy = AppGlobal.DB.GetDataTable(strSql)
                    ' Clearing strSql matters only for the error box below: on failure this line
                    ' is skipped, so ShowErrorBox still receives the query text.
                    strSql = String.Empty
                Catch expMessageDialogError As MessageDialogErrorException
                    expError = expMessageDialogError
                Catch ex As Exception
                    expError = New ExceptionDbSelect(ex.Message, ex)
                Finally
                End Try

                ' A failed query leaves tblDeputy as Nothing, so the name list stays empty while
                ' the reason list and the selections are still built.
                If Not tblDeputy Is Nothing Then

                    'work配列に重複しない代理補助者名を設定する
                    Dim blnFind As Boolean

                    For i As Integer = 0 To tblDeputy.Rows.Count() - 1

                        If Me.GetDate(tblDeputy.Rows(i)("執行日")) = Me.mOwner.KeyExecuteDay Then
                            blnFind = True


                            '代理補助者氏名１と、代理補助者氏名２の文字列を確認
                            '一致する文字列があれば、代理補助者名は登録しない 
                            '一致する文字列がなければ work配列に追加する
                            For j As Integer = 0 To work1.Count() - 1

                                Dim newName1 As String = DirectCast(work1(j), String)
                                If newName1 <> "" AndAlso newName1.Equals(Me.GetString(tblDeputy.Rows(i)("代理補助者氏名１"))) Then
                                    blnFind = False
                                    Exit For
                                End If
                                '比較用代理補助者氏名２と、一致する文字列があるか確認する
                                Dim newName2 As String = DirectCast(work2(j), String)
                                If newName2 <> "" AndAlso newName2.Equals(Me.GetString(tblDeputy.Rows(i)("代理補助者氏名２"))) Then
                                    blnFind = False
                                    Exit For
                                End If

                            Next

                            If blnFind Then
                                ' Rows with both names empty are not stored, so blank assistants
                                ' never appear in the list.
                                If Me.GetString(tblDeputy.Rows(i)("代理補助者氏名１")) <> "" OrElse Me.GetString(tblDeputy.Rows(i)("代理補助者氏名２")) <> "" Then
                                    work1.Add(Me.GetString(tblDeputy.Rows(i)("代理補助者氏名１")))
                                    work2.Add(Me.GetString(tblDeputy.Rows(i)("代理補助者氏名２")))
                                End If
                            End If
                        End If
                    Next

                End If


                If Not tblDeputy Is Nothing Then
                    tblDeputy.Dispose()
                    tblDeputy = Nothing
                End If

                ' The query error is reported only after the table has been released, and
                ' processing then goes on to the selected names.
                If Not expError Is Nothing Then
                    Me.ShowErrorBox(AppGlobal.User, "代理補助者氏名の取得中にエラーが発生しました。", expError, strSql)
                End If

                ' The vote info is consulted only when the owner's slot is Nothing; otherwise the
                ' owner's name is selected.
                If Not Me.mOwner.DeputyName(0) Is Nothing Then
                    selected_deputy_name1 = Me.mOwner.DeputyName(0)
                Else
                    Dim datDeputyName1() As DataRow = datVoteInfo.Select("[代理補助者氏名１] IS NOT NULL AND [取消日時] IS NULL")
                    If datDeputyName1.Length() > 0 Then
                        selected_deputy_name1 = Me.GetString(datDeputyName1(0)("代理補助者氏名１"))
                    End If
                End If

                If Not Me.mOwner.DeputyName(1) Is Nothing Then
                    selected_deputy_name2 = Me.mOwner.DeputyName(1)
                Else
                    Dim datDeputyName2() As DataRow = datVoteInfo.Select("[代理補助者氏名２] IS NOT NULL AND [取消日時] IS NULL")
                    If datDeputyName2.Length() > 0 Then
                        selected_deputy_name2 = Me.GetString(datDeputyName2(0)("代理補助者氏名２"))
                    End If
                End If

            Catch ex As Exception
                Me.ShowErrorBox(AppGlobal.User, "代理補助者情報の取得中にエラーが発生しました。", New ExceptionDbSelect(ex.Message, ex), String.Empty)
            End Try

        End If

        js = New JavaScriptSerializer

        ' List<Object>へ格納
        For i As Integer = 0 To work1.Count() - 1
            ' Pairs are rebuilt from the two parallel lists by index, so DeputyName keeps the
            ' query's day-then-name order.
            dNameDeputy.Add(New NameDeputy With {.NameDeputy1 = work1(i).ToString(), .NameDeputy2 = work2(i).ToString()})
        Next

        ' オブジェクトをhashtableへ格納
        objhashtable.Add("SelectedReason", selected_deputy_reason)
        objhashtable.Add("SelectedName1", selected_deputy_name1)
        objhashtable.Add("SelectedName2", selected_deputy_name2)
        objhashtable.Add("DeputyReason", deputy_dat)
        objhashtable.Add("DeputyName", dNameDeputy)

        ' JSONへシリアライズ(クライアントへ渡す)
        gJsStr = js.Serialize(objhashtable)

    End Sub

    ''' <summary>
    ''' JavaScriptSerializer writes the public properties, so each reason appears in the JSON as an
    ''' object with KeyCode and a.
    ''' </summary>
    Private Structure DeputyReason

        Private m_Key As String
        Private m_DeputyReason As String

        Public Sub New(ByVal key As String, ByVal data As String)

            Me.KeyCode = key
            Me.a = data

        End Sub

        Public Property KeyCode() As String
            Get
                Return Me.m_Key
            End Get
            Set(ByVal value As String)
                Me.m_Key = value
            End Set
        End Property

        Public Property a() As String
            Get
                Return Me.m_DeputyReason
            End Get
            Set(ByVal value As String)
                Me.m_DeputyReason = value
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Serialised through its public properties, so each pair appears in the JSON as an object with
    ''' NameDeputy1 and NameDeputy2.
    ''' </summary>
    Private Structure NameDeputy

        Private m_NameDeputy1 As String
        Private m_NameDeputy2 As String

        Public Sub New(ByVal nameDeputy1 As String, ByVal nameDeputy2 As String)

            Me.NameDeputy1 = nameDeputy1
            Me.NameDeputy2 = nameDeputy2

        End Sub

        Public Property NameDeputy1() As String
            Get
                Return Me.m_NameDeputy1
            End Get
            Set(ByVal value As String)
                Me.m_NameDeputy1 = value
            End Set
        End Property

        Public Property NameDeputy2() As String
            Get
                Return Me.m_NameDeputy2
            End Get
            Set(ByVal value As String)
                Me.m_NameDeputy2 = value
            End Set
        End Property
    End Structure
End Class
