''' <summary>
''' ポップアップ表示コントロール(ctlAcceptSubUC の dlgVoter / dlgElection)
''' </summary>
Namespace Global
    Public Class PopupControlExtender : Inherits System.Web.UI.Control
    End Class
End Namespace
