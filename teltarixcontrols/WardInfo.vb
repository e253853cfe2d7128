''' <summary>
''' Plain data holders: WardInfo carries a ward's code, name, chairperson and color, and AcceptInfo
''' carries a reception's code, name and color. Each class also has its own Counting list.
''' </summary>
Friend Class WardInfo

    '' 任意の番号コードを指定しない場合の文字定数
    Public Const TEMP_CODE_CHAR As Char = "*"c

    ''選挙区コードの固定桁数
    Public Const CODE_LENGTH_FIX As Integer = 5

    '''<summary>区コード</summary>
    Public Code As String = String.Empty
    '''<summary>区名称</summary>
    Public Name As String = String.Empty

    '''<summary>委員長</summary>
    Public Chairperson As String = String.Empty

    '''<summary>区色</summary>
    Public Color As System.Drawing.Color = System.Drawing.Color.Empty

    ''' <summary>
    ''' Created per instance and untyped, so items need casting when read.
    ''' </summary>
    Public Counting As New ArrayList

End Class

Friend Class AcceptInfo

    '''<summary>受付コード</summary>
    Public Code As String = String.Empty
    '''<summary>受付名称</summary>
    Public Name As String = String.Empty

    '''<summary>区色</summary>
    Public Color As System.Drawing.Color = System.Drawing.Color.Empty

    Public Counting As New ArrayList

End Class
