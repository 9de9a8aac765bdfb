''' <summary>
''' With no control box, only the calling code can close this window.
''' </summary>
Public Class ProgressDialog
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


End Class
