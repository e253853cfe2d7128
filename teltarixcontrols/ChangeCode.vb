''' <summary>
''' Turns raw change codes into the ChangeCodeKind00, ChangeCodeKind01 and ChangeCodeKind91
''' enumerations, whether they are read from a data row or typed as text, and maps each kind to
''' whether the person keeps suffrage. The GetChangeKind functions feed the HasSuffrage functions of
''' the same family. A value that cannot be read falls back to NONE. NONE is not among the listed
''' cases, so it reaches Case Else and yields True. All members are Shared and keep no state, and
''' only HasSuffrage00 also reads the global AcceptOversea flags and a SystemSetting.
''' </summary>
Public Class ChangeCode
    Public Shared Function GetChangeKind00(ByVal objCode As Object) As ChangeCodeKind00
        ' IsDBNull is False for Nothing, so a Nothing argument reaches objCode.GetType, throws,
        ' and is caught below as NONE.
        If IsDBNull(objCode) = True Then Return ChangeCodeKind00.NONE
        Try
            Dim intCode As Integer
            ' Strings go through the shared ParseInteger. Any other type uses CInt, which throws
            ' for values it cannot convert or that fall outside Integer range, and both cases end
            ' in NONE.
            If objCode.GetType Is GetType(String) = True Then
                intCode = AppGlobal.Format.ParseInteger(CStr(objCode))
            Else
                intCode = CInt(objCode)
            End If
            ' CType does not check that the number is a defined member, so an unknown code such as
            ' 99 comes back as an undefined value, and the HasSuffrage functions then reach Case
            ' Else and return True.
            Return CType(intCode, ChangeCodeKind00)
        Catch expError As System.Exception
            Return ChangeCodeKind00.NONE
        End Try
    End Function
    Public Shared Function GetChangeKind01(ByVal objCode As Object) As ChangeCodeKind01
        If IsDBNull(objCode) = True Then Return ChangeCodeKind01.NONE
        Try
            Dim intCode As Integer
            If objCode.GetType Is GetType(String) = True Then
                intCode = AppGlobal.Format.ParseInteger(CStr(objCode))
            Else
                intCode = CInt(objCode)
            End If
            Return CType(intCode, ChangeCodeKind01)
        Catch expError As System.Exception
            Return ChangeCodeKind01.NONE
        End Try
    End Function
    Public Shared Function GetChangeKind91(ByVal objCode As Object) As ChangeCodeKind91
        If IsDBNull(objCode) = True Then Return ChangeCodeKind91.NONE
        Try
            Dim intCode As Integer
            If objCode.GetType Is GetType(String) = True Then
                intCode = AppGlobal.Format.ParseInteger(CStr(objCode))
            Else
                intCode = CInt(objCode)
            End If
            Return CType(intCode, ChangeCodeKind91)
        Catch expError As System.Exception
            Return ChangeCodeKind91.NONE
        End Try
    End Function
    ''' <summary>
    ''' Passes ElectionKind.NONE, so an overseas move is judged by the 国政 flag, never the 国審 one.
    ''' </summary>
    Public Shared Function HasSuffrage00(ByVal enmChange As ChangeCodeKind00, ByVal enmElectionWork As ElectionWorkKind, ByRef sysSetting As SystemSetting) As Boolean
        Return HasSuffrage00(enmChange, enmElectionWork, sysSetting, ElectionKind.NONE)
    End Function
    ''' <summary>
    ''' sysSetting is passed ByRef but only read, and only for 職権消除.
    ''' </summary>
    Public Shared Function HasSuffrage00(ByVal enmChange As ChangeCodeKind00, ByVal enmElectionWork As ElectionWorkKind, ByRef sysSetting As SystemSetting, ByVal enmElectionKind As ElectionKind) As Boolean
        Select Case enmChange
            Case ChangeCodeKind00.国外転出
                Select Case enmElectionWork
                    Case ElectionWorkKind.国政
                        If enmElectionKind = ElectionKind.国審 Then
                            ' AcceptOversea is tested as a bit set, so the result is True only
                            ' when the chosen flag bit is on, whatever other bits are set.
                            Return (AppGlobal.System.AcceptOversea And AcceptOverseaKind.国審) = AcceptOverseaKind.国審
                        Else
                            Return (AppGlobal.System.AcceptOversea And AcceptOverseaKind.国政) = AcceptOverseaKind.国政
                        End If
                    Case Else
                        Return False
                End Select
            Case ChangeCodeKind00.県外転出
                Select Case enmElectionWork
                    Case ElectionWorkKind.国政
                        Return True
                    Case Else
                        Return False
                End Select
            Case ChangeCodeKind00.県内転出
                Select Case enmElectionWork
                    Case ElectionWorkKind.国政, ElectionWorkKind.県政
                        Return True
                    Case Else
                        Return False
                End Select
            Case ChangeCodeKind00.転出取消
                Return True
            Case ChangeCodeKind00.死亡, ChangeCodeKind00.失踪宣告, ChangeCodeKind00.国籍喪失
                Return False
            ' Only 国政 work consults the ErasedCanVote setting. Every other work kind, NONE
            ' included, returns False.
            Case ChangeCodeKind00.職権消除
                Select Case enmElectionWork
                    Case ElectionWorkKind.国政
                        Return sysSetting.ErasedCanVote
                    Case ElectionWorkKind.NONE
                        Return False
                    Case Else
                        Return False
                End Select
            Case ChangeCodeKind00.職権回復
                Return True
            Case Else
                Return True
        End Select
    End Function
    ''' <summary>
    ''' Unlike HasSuffrage00, the 01 and 91 maps depend on nothing but the change kind.
    ''' </summary>
    Public Shared Function HasSuffrage01(ByVal enmChange As ChangeCodeKind01) As Boolean
        Select Case enmChange
            Case ChangeCodeKind01.誤載, ChangeCodeKind01.十一条
                Return False
            Case ChangeCodeKind01.四ヶ月抹消, ChangeCodeKind01.新住所地
                Return False
            Case ChangeCodeKind01.補正登録
                Return True
            Case ChangeCodeKind01.在外移転
                Return False
            Case Else
                Return True
        End Select
    End Function
    Public Shared Function HasSuffrage91(ByVal enmChange As ChangeCodeKind91) As Boolean
        Select Case enmChange
            Case ChangeCodeKind91.誤載, ChangeCodeKind91.四条
                Return False
            Case ChangeCodeKind91.他市登録
                Return False
            Case ChangeCodeKind91.補正登録
                Return True
            Case Else
                Return True
        End Select
    End Function
    Public Shared Function GetCodeID(ByVal intID As Integer) As String
        ' PadLeft only widens, so 5 gives "CHR05" and 123 gives "CHR123" without truncation.
        Return "CHR" + intID.ToString.PadLeft(2, "0"c)
    End Function
End Class
