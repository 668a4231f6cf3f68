Public Class frmReady
    Inherits System.Windows.Forms.Form
End Class
