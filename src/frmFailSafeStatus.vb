''' <summary>
''' Declares the frmFailSafeStatus form class, which adds no members here.
''' </summary>
Public Class frmFailSafeStatus

End Class
