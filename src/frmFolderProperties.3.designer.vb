Partial Class frmFolderProperties
    Inherits System.Windows.Forms.Form

End Class
