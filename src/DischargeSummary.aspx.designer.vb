Partial Public Class EMR_DischargeSummary

    Protected WithEvents EntryDate As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents divTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents hdn_DsDeptWise As Global.System.Web.UI.WebControls.HiddenField

    Protected WithEvents dd As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    Protected WithEvents hdndpCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    Protected WithEvents hdnDtSlno As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    Protected WithEvents divPrint As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    Protected WithEvents divDischarge As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents PlaceHoldDischarge As Global.System.Web.UI.WebControls.PlaceHolder

    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button

    Protected WithEvents btnLoadImg As Global.System.Web.UI.HtmlControls.HtmlInputButton

    Protected WithEvents btnApplyTemplate As Global.System.Web.UI.HtmlControls.HtmlInputButton

    Protected WithEvents updatepanel9 As Global.System.Web.UI.UpdatePanel

    Protected WithEvents btnPreview As Global.System.Web.UI.HtmlControls.HtmlInputButton

    Protected WithEvents btnPrev As Global.System.Web.UI.HtmlControls.HtmlButton

    Protected WithEvents hdnChanged As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    Protected WithEvents hdnTextName As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    Protected WithEvents btnDSUser As Global.System.Web.UI.HtmlControls.HtmlInputButton

    Protected WithEvents divImage As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents divImageHead As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents divSurgeryDet As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents divOpNotes As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents DischargeSummary As Global.System.Web.UI.HtmlControls.HtmlForm

End Class
