Partial Public Class frmCONFIG_PRIMMEACESSO

  Inherits System.Windows.Forms.Form

End Class
