' Stand-in for DevExpress's XtraForm and XtraMessageBox: a plain Windows Forms form whose
' IconOptions set its icon, and the system's modal message box.

Namespace XtraEditors

    Public Class XtraForm
        Inherits Form

        Public ReadOnly Property IconOptions As FormIconOptions

        Public Sub New()
            IconOptions = New FormIconOptions(Me)
        End Sub
    End Class

    Public Class FormIconOptions
        Private ReadOnly _form As Form

        Friend Sub New(ByVal form As Form)
            _form = form
        End Sub

        Public Property Icon As Icon
            Get
                Return _form.Icon
            End Get
            Set(ByVal value As Icon)
                _form.Icon = value
            End Set
        End Property
    End Class

    Public NotInheritable Class XtraMessageBox
        Private Sub New()
        End Sub

        Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon)
        End Function
    End Class

End Namespace
