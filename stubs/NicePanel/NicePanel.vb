' Stand-in for PureComponents' NicePanel, a commercial panel control: here a plain Panel, since
' the program's designer only places controls on it.
Public Class NicePanel
    Inherits System.Windows.Forms.Panel
End Class
