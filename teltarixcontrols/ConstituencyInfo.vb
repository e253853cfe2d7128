Imports System.Drawing

Friend Class ConstituencyInfo
    ''' <summary>
    ''' コード未入力時に付与する仮コードの文字
    ''' </summary>
    Public Const TEMP_CODE_CHAR As Char = "*"c
    ''' <summary>
    ''' コード（Code）を設定
    ''' </summary>
    Public Code As String = String.Empty
    ''' <summary>
    ''' 表示用コード
    ''' </summary>
    Public CodeShow As String = String.Empty
    ''' <summary>
    ''' 選挙区の種類を指定
    ''' </summary>
    Public Kind As ElectionKind = ElectionKind.NONE
    ''' <summary>
    ''' 選挙区の名前(Name)を設定
    ''' </summary>
    Public Name As String = String.Empty
    ''' <summary>
    ''' 表示色を設定
    ''' </summary>
    Public Color As Color = Color.Empty
    ''' <summary>
    ''' Counting is an untyped ArrayList created per instance, so entries are never shared.
    ''' </summary>
    Public Counting As New System.Collections.ArrayList
End Class
