Partial Public Class IXREMEXView : Inherits System.Windows.Forms.UserControl

End Class
