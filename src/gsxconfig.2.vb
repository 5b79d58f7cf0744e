Imports System.IO.Ports

Partial Public Class gsxconfig
    Inherits System.Windows.Forms.Form


#Region "Designer"

#End Region

End Class
