Option Strict On
Option Explicit On


Partial Public Class ctlAcceptSubUC

    '''<summary>
    '''dlgVoter コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド。
    '''変更するには、フィールドの宣言をデザイナー ファイルから
    '''コード ビハインド ファイルに移動します。
    '''</remarks>
    Protected WithEvents dlgVoter As Global.PopupControlExtender

    '''<summary>
    '''divContent コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド。
    '''変更するには、フィールドの宣言をデザイナー ファイルから
    '''コード ビハインド ファイルに移動します。
    '''</remarks>
    Protected WithEvents divContent As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''rpDataCommon コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド。
    '''変更するには、フィールドの宣言をデザイナー ファイルから
    '''コード ビハインド ファイルに移動します。
    '''</remarks>
    Protected WithEvents rpDataCommon As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''dlgElection コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド。
    '''変更するには、フィールドの宣言をデザイナー ファイルから
    '''コード ビハインド ファイルに移動します。
    '''</remarks>
    Protected WithEvents dlgElection As Global.PopupControlExtender

    '''<summary>
    '''rpDataElection コントロール。
    '''</summary>
    '''<remarks>
    '''自動生成されたフィールド。
    '''変更するには、フィールドの宣言をデザイナー ファイルから
    '''コード ビハインド ファイルに移動します。
    '''</remarks>
    Protected WithEvents rpDataElection As Global.System.Web.UI.WebControls.Repeater
End Class
