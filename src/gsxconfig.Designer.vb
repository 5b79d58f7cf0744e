Partial Class gsxconfig
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents ctl_intVmax As System.Windows.Forms.TrackBar
    Friend WithEvents label_intVmax As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents ctl_extVmax As System.Windows.Forms.TrackBar
    Friend WithEvents label_extVmax As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents ctl_lineIn As System.Windows.Forms.TrackBar
    Friend WithEvents label_lineOut As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents ctl_lineOut As System.Windows.Forms.TrackBar
    Friend WithEvents label_lineIn As System.Windows.Forms.Label
    Friend WithEvents tab_network As System.Windows.Forms.TabPage
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents ctl_dhcp_refresh As System.Windows.Forms.ComboBox
End Class
