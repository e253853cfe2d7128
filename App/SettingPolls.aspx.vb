''' <summary>
''' Empty page class whose only role is to opt into session-state access.
''' </summary>
Public Class SettingPolls
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

End Class
