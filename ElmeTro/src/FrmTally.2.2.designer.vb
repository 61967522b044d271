Partial Class FrmTally
    Inherits System.Windows.Forms.Form

End Class
