' Holds a display text paired with a code and builds the string shown for it. ToString returns the
' text alone, or, when TextWithCode is set, a code joined to the text by the separator. That code
' is CodeShow when it is non-empty, otherwise Code. Every string setter turns Nothing into an
' empty string, so ToString, ItemText and Clone never meet a null field. All constructors funnel
' into the five-argument one, which assigns through the properties so that rule also holds for
' constructor arguments.
Partial Public Class CodeItemString

    '区切り文字
    Private Const DEFAULT_SEPARATE As String = " "

    ''' <summary>表示用データ</summary>
    Private mText As String
    ''' <summary>コード</summary>
    Private mCode As String
    ''' <summary>表示用コード</summary>
    Private mCodeShow As String
    ''' <summary>コード表示　ON / OFF</summary>
    Private mTextWithCode As Boolean
    ''' <summary>区切り文字</summary>
    Private mSeparate As String

    Public Sub New(ByRef strText As String, _
                   ByRef strCode As String, _
                   ByRef strCodeShow As String, _
                   ByRef bolTextWithCode As Boolean, _
                   ByRef strSeparate As String)
        Me.Text = strText
        Me.Code = strCode
        Me.CodeShow = strCodeShow
        Me.TextWithCode = bolTextWithCode
        Me.Separate = strSeparate
    End Sub

    Public Sub New()
        ' Chains to the two-argument constructor, giving an item with empty text and code, no
        ' display code, code display off and the default single-space separator.
        Me.New(String.Empty, String.Empty)
    End Sub

    Public Sub New(ByRef strText As String, ByRef strCode As String)
        Me.New(strText, strCode, String.Empty, False, DEFAULT_SEPARATE)
    End Sub

    Public Property Code() As String
        Get
            Return Me.mCode
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                value = String.Empty
            End If
            Me.mCode = value
        End Set
    End Property

    Public Property CodeShow() As String
        Get
            Return Me.mCodeShow
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                value = String.Empty
            End If
            Me.mCodeShow = value
        End Set
    End Property

    Public ReadOnly Property ItemText() As String
        Get
            ' Returns exactly what ToString composes, so it follows TextWithCode, CodeShow and
            ' Separate.
            Return Me.ToString
        End Get
    End Property

    Public Property Separate() As String
        Get
            Return Me.mSeparate
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                value = String.Empty
            End If
            Me.mSeparate = value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return Me.mText
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                value = String.Empty
            End If
            Me.mText = value
        End Set
    End Property

    Public Property TextWithCode() As Boolean
        Get
            Return Me.mTextWithCode
        End Get
        Set(ByVal value As Boolean)
            Me.mTextWithCode = value
        End Set
    End Property

    Public Function Clone() As CodeItemString
        ' Passes the current values to the full constructor to make a separate item, so changing
        ' one item's properties afterwards leaves the other unchanged.
        Return New CodeItemString(Me.Text, Me.Code, Me.CodeShow, Me.TextWithCode, Me.Separate)
    End Function

    Public Overrides Function ToString() As String
        ' Example: with code "01", separator " " and text "Tokyo", the result is "01 Tokyo". With
        ' CodeShow "A" it is "A Tokyo". With TextWithCode off it is just "Tokyo".
        If (Me.mTextWithCode) Then
            'コード表示する
            If String.IsNullOrEmpty(Me.mCodeShow) Then
                Return Me.mCode & Me.mSeparate & Me.mText
            Else
                Return Me.mCodeShow & Me.mSeparate & Me.mText
            End If
        Else
            'コード表示しない
            Return Me.mText
        End If
    End Function

End Class
