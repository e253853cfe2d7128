Option Explicit On 
Option Strict On

Imports Microsoft.VisualBasic
Imports System


''' <summary>
''' データベース検索操作の例外
''' </summary>
Public Class ExceptionDbSelect : Inherits MessageDialogErrorException

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="strMessage">[入]ユーザー向けのエラーメッセージ</param>
    Public Sub New(ByRef strMessage As String)
        MyBase.New(strMessage)
    End Sub

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="strMessage">[入]ユーザー向けのエラーメッセージ</param>
    ''' <param name="expError">エラー内容</param>
    Public Sub New(ByRef strMessage As String, ByVal expError As Exception)
        MyBase.New(strMessage, expError)
    End Sub

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="strMessage">[入]ユーザー向けのエラーメッセージ</param>
    ''' <param name="expError">エラー内容</param>
    ''' <param name="strSQL">SQL文</param>
    Public Sub New(ByRef strMessage As String, ByVal expError As Exception, ByRef strSQL As String)
        ' The SQL text goes to the base class with the message and cause; this class keeps no copy
        ' of its own.
        MyBase.New(strMessage, expError, strSQL)
    End Sub

#Region " プロパティ "

    ''' <summary>
    ''' エラー対応種別
    ''' </summary>
    Public Overrides ReadOnly Property ActionKind() As ErrorActionKind
        Get
            ' Always DB_SELECT, whichever constructor built the instance, so any handler reading
            ' ActionKind treats it as a select failure.
            Return ErrorActionKind.DB_SELECT
        End Get
    End Property

#End Region

End Class
