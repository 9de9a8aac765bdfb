Public Class ListAddEditForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region


    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        ' Only hides the form, so the caller reads the entry from Address.Text afterwards.
        Me.Hide()
    End Sub

    Private Sub CancelMeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelMeButton.Click
        ' Blanking the entry tells the caller nothing is to be saved.
        Address.Text = ""
        Me.Hide()
    End Sub

    Private Sub ListAddEditForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' The close box saves nothing either: only Save ends the dialog with OK.
        If DialogResult <> DialogResult.OK Then Address.Text = ""
    End Sub
End Class
