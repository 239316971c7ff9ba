Partial Public Class MainFrame
    Inherits System.Windows.Forms.Form

End Class
