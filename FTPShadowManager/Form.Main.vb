Imports Shadow.Server
Imports Shadow.MyUtility
Imports Shadow.MyManagement

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

End Class
