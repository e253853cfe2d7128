' Stand-in for the outside dialog helper library (MessageService) that the library's
' MessageSetting.SetFormColorQuery calls; that library is not available here. Only the members
' called are written: the constructor and GetBackFormRGB.
Namespace Global.MessageService
    Public Class DialogHelper
        Public Sub New(ByVal strTitle As String, ByVal strText As String, ByVal strIcon As String)
        End Sub

        ''' <summary>The background colour of the control, or of the nearest parent that sets one, as &amp;HRRGGBB.</summary>
        Public Function GetBackFormRGB(ByVal form As System.Web.UI.Control) As Integer
            Dim ctl As System.Web.UI.Control = form
            Do While ctl IsNot Nothing
                Dim web As System.Web.UI.WebControls.WebControl = TryCast(ctl, System.Web.UI.WebControls.WebControl)
                If web IsNot Nothing AndAlso Not web.BackColor.IsEmpty Then Return web.BackColor.ToArgb() And &HFFFFFF
                ctl = ctl.Parent
            Loop
            Return System.Drawing.Color.White.ToArgb() And &HFFFFFF
        End Function
    End Class
End Namespace
