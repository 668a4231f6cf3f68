Public Class frmConnect
    Inherits System.Windows.Forms.Form
End Class
