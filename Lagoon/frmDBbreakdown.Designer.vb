Partial Class frmDBbreakdown
	Inherits System.Windows.Forms.Form

    Friend WithEvents Tab_PK As System.Windows.Forms.TabPage
    Friend WithEvents Tab_Perm As System.Windows.Forms.TabPage
    Friend WithEvents Tab_tblSizes As System.Windows.Forms.TabPage
    Friend WithEvents Tab_AllObjects As System.Windows.Forms.TabPage
    Friend WithEvents Tab_Bio As System.Windows.Forms.TabPage
    Friend WithEvents Tab_Logins As System.Windows.Forms.TabPage
    Friend WithEvents rbAll As System.Windows.Forms.RadioButton

End Class
