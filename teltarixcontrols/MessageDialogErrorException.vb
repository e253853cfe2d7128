''' <summary>
''' Abstract exception that carries in SqlString the SQL text tied to a failure, and requires each
''' subclass to supply ActionKind. The message-only constructor leaves SqlString empty. The
''' inner-exception constructor copies SqlString from an inner MessageDialogErrorException and
''' otherwise leaves it empty. The three-argument constructor stores the given text.
''' </summary>
Public MustInherit Class MessageDialogErrorException
    Inherits Exception

    Private mSqlString As String

    Public MustOverride ReadOnly Property ActionKind() As ErrorActionKind


    Public Sub New(ByRef strMessage As String)
        MyBase.New(strMessage)

        mSqlString = String.Empty
    End Sub

    Public Sub New(ByRef strMessage As String, ByRef expError As Exception)
        MyBase.New(strMessage, expError)

        If TypeOf expError Is MessageDialogErrorException Then
            mSqlString = DirectCast(expError, MessageDialogErrorException).SqlString
        Else
            mSqlString = String.Empty
        End If
    End Sub

    Public Sub New(ByRef strMessage As String, ByRef expError As Exception, ByRef strSQL As String)
        MyBase.New(strMessage, expError)

        mSqlString = strSQL
    End Sub

    Public ReadOnly Property SqlString() As String
        Get
            Return mSqlString
        End Get
    End Property
End Class
