''' <summary>
''' Pairs an integer code with display text and renders them as one string, optionally prefixed by
''' the zero-padded code. ToString reads the same fields the properties set, and ItemText reads
''' ToString. The setters normalize input so Text and Separate are never Nothing and Place is never
''' negative, which keeps ToString from failing. Clone copies all five values into a new instance.
''' </summary>
Public Class CodeItemInteger
    Private Const DEFAULT_SEPARATE As String = " "
    Public Sub New(ByRef strText As String, ByRef intCode As Integer, ByRef bolTextWithCode As Boolean, ByRef strSeparate As String, ByRef intPlace As Integer)
        Me.Text = strText
        Me.Code = intCode
        Me.TextWithCode = bolTextWithCode
        Me.Separate = strSeparate
        Me.Place = intPlace
    End Sub
    Public Sub New()
        ' Defaults are empty text, code 0, code prefix off, a single-space separator and no
        ' padding.
        Me.New(String.Empty, 0)
    End Sub
    Public Sub New(ByRef strText As String, ByRef intCode As Integer)
        Me.New(strText, intCode, False, DEFAULT_SEPARATE, 0)
    End Sub
    Private mText As String
    Private mCode As Integer
    Private mTextWithCode As Boolean
    Private mSeparate As String
    Private mPlace As Integer
    Public Property Code() As Integer
        Get
            Return mCode
        End Get
        Set(ByVal value As Integer)
            mCode = value
        End Set
    End Property
    Public ReadOnly Property ItemText() As String
        Get
            Return Me.ToString
        End Get
    End Property
    Public Property Place() As Integer
        Get
            Return mPlace
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then value = 0
            mPlace = value
        End Set
    End Property
    Public Property Separate() As String
        Get
            Return mSeparate
        End Get
        Set(ByVal value As String)
            If value Is Nothing = True Then value = String.Empty
            mSeparate = value
        End Set
    End Property
    Public Property Text() As String
        Get
            Return mText
        End Get
        Set(ByVal value As String)
            If value Is Nothing = True Then value = String.Empty
            mText = value
        End Set
    End Property
    Public Property TextWithCode() As Boolean
        Get
            Return mTextWithCode
        End Get
        Set(ByVal value As Boolean)
            mTextWithCode = value
        End Set
    End Property
    Public Function Clone() As CodeItemInteger
        Return New CodeItemInteger(Me.Text, Me.Code, Me.TextWithCode, Me.Separate, Me.Place)
    End Function
    Public Overrides Function ToString() As String
        If mTextWithCode = True Then
            ' Code 7, Place 3, Separate " " and Text "abc" give "007 abc". A code wider than Place
            ' is not cut. A negative code is padded ahead of its minus sign, so -7 with Place 3
            ' gives "0-7".
            Return mCode.ToString.PadLeft(mPlace, "0"c) + mSeparate + mText
        Else
            Return mText
        End If
    End Function
End Class
