Partial Public Class CydeTec_User_Dashboard

    Protected WithEvents btnUserSettings As Global.System.Web.UI.WebControls.LinkButton

    Protected WithEvents lblUserInfo As Global.System.Web.UI.WebControls.Label

    Protected WithEvents btnSubmitNew As Global.System.Web.UI.WebControls.ImageButton

    Protected WithEvents btnContactUs As Global.System.Web.UI.WebControls.ImageButton

    Protected WithEvents btnFindADealer As Global.System.Web.UI.WebControls.ImageButton

    Protected WithEvents gvDashboard As Global.System.Web.UI.WebControls.GridView

    Protected WithEvents myModalPopup As Global.GenericPopup

    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel

    Protected WithEvents UpdateProgress1 As Global.System.Web.UI.UpdateProgress

End Class
