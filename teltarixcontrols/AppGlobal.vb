' Holds process-wide state as Shared fields, so every caller in the application domain reaches the
' same helper instances, debug flag and login control reference.
Imports System.Web

''' <summary> アプリケーション管理 </summary>
Public Class AppGlobal

    Public Const TEXT_CRLF As String = "↓"

    Public Shared RunDebug As Boolean = False

    ''' <summary> ログインページのLoginオブジェクト </summary>
    Public Shared LoginRef As System.Web.UI.WebControls.Login = Nothing

#Region "クラス・オブジェクト"

    Public Shared DB As New Database
    Public Shared Format As New FormatValue
    Public Shared System As New SystemSetting
    Public Shared Terminal As New TerminalSetting
    Public Shared User As New UserAccount
    Public Shared Msg As New MessageSetting
    Public Shared Election As New ElectionInformation
    Public Shared Elector As New ElectorCount
#End Region

    ''' <summary> 反映前 </summary>
    Public Shared ReadOnly Property SystemModeBefore() As Boolean
        Get
            ' Fixed to False, so any caller that branches on this property always takes the same
            ' path.
            Return False
        End Get
    End Property

End Class
