Imports DevExpress.Skins
Imports DevExpress.UserSkins

Public Class BackupReport

    Public stringToShow As String = ""

    Shared Sub New()
        DevExpress.UserSkins.BonusSkins.Register()
        DevExpress.Skins.SkinManager.EnableFormSkins()
    End Sub

    Private Sub BackupReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Set stringToShow before showing the dialog, because it is read only here. It must not be
        ' Nothing, and a blank report closes the dialog.
        If stringToShow.Trim() = "" Then
            Close()
            Exit Sub
        End If

        ' Simple way ot make MemoEdit readonly, without using menu option ReadOnly, that makes controls text grayish
        With MemoEdit1
            .TabStop = False
            .BackColor = BackColor
            .Text = stringToShow
        End With

    End Sub

End Class
