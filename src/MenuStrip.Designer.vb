Partial Class MenuStrip
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtFind As System.Windows.Forms.TextBox
    Friend WithEvents cboMain As System.Windows.Forms.ComboBox
End Class
