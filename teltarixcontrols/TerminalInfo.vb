''' <summary>
''' Pairs a name with two ArrayLists, Ward and Counting, each created empty per instance.
''' </summary>
Public Class TerminalInfo
    Public Name As String = String.Empty
    Public Ward As New System.Collections.ArrayList
    Public Counting As New System.Collections.ArrayList
End Class
