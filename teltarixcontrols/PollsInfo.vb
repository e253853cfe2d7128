' Holds a poll's code, names and place text fields plus a display Color, with every string
' starting empty rather than Nothing.
Imports System.Drawing

Friend Class PollsInfo
    Public Code As String = String.Empty
    Public Name As String = String.Empty
    Public PlaceName As String = String.Empty
    Public PlaceOpenTime As String = String.Empty
    Public PlaceAdd As String = String.Empty
    Public PlaceTel As String = String.Empty
    Public PlaceFax As String = String.Empty
    Public Color As Color = Color.Empty
End Class
