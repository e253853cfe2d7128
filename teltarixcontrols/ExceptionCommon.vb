''' <summary>
''' Wraps an error message, optionally with an inner exception and SQL text, passing each argument
''' straight to MessageDialogErrorException.
''' </summary>
Public Class ExceptionCommon
    Inherits MessageDialogErrorException

    Sub New(ByRef strMessage As String)

        MyBase.New(strMessage)

    End Sub

    Sub New(ByRef strMessage As String, ByVal expError As Exception)

        MyBase.New(strMessage, expError)

    End Sub

    Sub New(ByRef strMessage As String, ByVal expError As Exception, ByRef strSQL As String)

        MyBase.New(strMessage, expError, strSQL)

    End Sub

    ''' <summary>
    ''' Reporting ErrorActionKind.Common is the only behavior this class adds to its base.
    ''' </summary>
    Public Overrides ReadOnly Property ActionKind() As ErrorActionKind
        Get
            Return ErrorActionKind.Common
        End Get
    End Property

End Class
