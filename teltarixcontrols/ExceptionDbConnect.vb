''' <summary>
''' Marks a database connection failure as a MessageDialogErrorException whose ActionKind is
''' DB_CONNECT. Its constructors pass the message, inner exception and SQL text straight to the
''' base.
''' </summary>
Public Class ExceptionDbConnect
    Inherits MessageDialogErrorException
    Public Sub New(ByRef strMessage As String)
        MyBase.New(strMessage)
    End Sub
    Public Sub New(ByRef strMessage As String, ByVal expError As System.Exception)
        MyBase.New(strMessage, expError)
    End Sub
    Public Sub New(ByRef strMessage As String, ByVal expError As System.Exception, ByRef strSQL As String)
        MyBase.New(strMessage, expError, strSQL)
    End Sub
    Public Overrides ReadOnly Property ActionKind() As ErrorActionKind
        Get
            Return ErrorActionKind.DB_CONNECT
        End Get
    End Property
End Class
