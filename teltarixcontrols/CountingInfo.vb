Imports System.Drawing

''' <summary>開票時の一覧で使うデータ格納クラス</summary>
Friend Class CountingInfo
    ''' <summary>仮開票番号として使う場合に先頭に付ける文字</summary>
    Public Const TEMP_CODE_CHAR As Char = "*"c

    ''' <summary>開票コード</summary>
    Public Code As String = String.Empty
    ''' <summary>開票名称(※候補者名はDBに持つ)</summary>
    Public Name As String = String.Empty
    ''' <summary>開票短縮名称(※候補者名はDBに持つ)</summary>
    Public ShortName As String = String.Empty
    ''' <summary>開票の色</summary>
    Public Color As System.Drawing.Color = System.Drawing.Color.Empty
    ''' <summary>PDF作成の場合に「Response.WriteFile」する元のPDFファイルパス</summary>
    Public PdfPath As String = String.Empty
    ''' <summary>投票内容一覧</summary>
    Public Polls As New ArrayList
    ''' <summary>明示的に指定する並び位置インデックス</summary>
    Public SpecifyIndex As Integer = System.Int32.MinValue
End Class
