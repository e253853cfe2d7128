''' <summary>
''' Groups shared Show_ entry points by voting kind: Show_期日前投票受付 under the early, absentee and
''' hospital voting region, and Show_投票所受付 under the polling station and postal region. Every
''' overload takes the person number, list kind code, execute day and accept day by reference. The
''' longer overloads add eight string fields, strPollsCode through strBirthday, and the Boolean
''' blnFromAftSerch; for polling-station acceptance some overloads also take blnFromBefVote. Callers
''' choose the overload that matches the fields they hold.
''' </summary>
Public Class FormSelector

#Region "期日前投票・不在者投票・病院投票"

    Public Shared Sub Show_期日前投票受付(ByRef lngPersonNumber As Long _
                                    , ByRef strListKindCode As String _
                                    , ByRef datExecuteDay As Date _
                                    , ByRef datAcceptDay As Date)

    End Sub

    Public Shared Sub Show_期日前投票受付(ByRef lngPersonNumber As Long _
                                    , ByRef strListKindCode As String _
                                    , ByRef datExecuteDay As Date _
                                    , ByRef datAcceptDay As Date _
                                    , ByRef blnFromAftSerch As Boolean)

    End Sub

    Public Shared Sub Show_期日前投票受付(ByRef lngPersonNumber As Long _
                                    , ByRef strListKindCode As String _
                                    , ByRef datExecuteDay As Date _
                                    , ByRef datAcceptDay As Date _
                                    , ByRef strPollsCode As String _
                                    , ByRef strBookNum As String _
                                    , ByRef strPageNum As String _
                                    , ByRef strLineNum As String _
                                    , ByRef strSexCode As String _
                                    , ByRef strExeDayID As String _
                                    , ByRef strNameKana As String _
                                    , ByRef strBirthday As String _
                                    , ByRef blnFromAftSerch As Boolean)

    End Sub

#End Region

#Region "投票所・郵便等"

    Public Shared Sub Show_投票所受付(ByRef lngPersonNumber As Long _
                                    , ByRef strListKindCode As String _
                                    , ByRef datExecuteDay As Date _
                                    , ByRef datAcceptDay As Date)
    End Sub

    Public Shared Sub Show_投票所受付(ByRef lngPersonNumber As Long _
                                    , ByRef strListKindCode As String _
                                    , ByRef datExecuteDay As Date _
                                    , ByRef datAcceptDay As Date _
                                    , ByRef strPollsCode As String _
                                    , ByRef strBookNum As String _
                                    , ByRef strPageNum As String _
                                    , ByRef strLineNum As String _
                                    , ByRef strSexCode As String _
                                    , ByRef strExeDayID As String _
                                    , ByRef strNameKana As String _
                                    , ByRef strBirthday As String)
    End Sub

    Public Shared Sub Show_投票所受付(ByRef lngPersonNumber As Long _
                                    , ByRef strListKindCode As String _
                                    , ByRef datExecuteDay As Date _
                                    , ByRef datAcceptDay As Date _
                                    , ByRef blnFromBefVote As Boolean _
                                    , ByRef blnFromAftSerch As Boolean)

    End Sub

    Public Shared Sub Show_投票所受付(ByRef lngPersonNumber As Long _
                                    , ByRef strListKindCode As String _
                                    , ByRef datExecuteDay As Date _
                                    , ByRef datAcceptDay As Date _
                                    , ByRef strPollsCode As String _
                                    , ByRef strBookNum As String _
                                    , ByRef strPageNum As String _
                                    , ByRef strLineNum As String _
                                    , ByRef strSexCode As String _
                                    , ByRef strExeDayID As String _
                                    , ByRef strNameKana As String _
                                    , ByRef strBirthday As String _
                                    , ByRef blnFromBefVote As Boolean _
                                    , ByRef blnFromAftSerch As Boolean)

    End Sub

#End Region

End Class
