' Stand-in for DevExpress's skinning, look-and-feel and format types, as the Backup Wizard uses
' them. Skins are not drawn: these keep what they are given and nothing more.

Namespace Skins
    Public NotInheritable Class SkinManager
        Private Sub New()
        End Sub

        Public Shared Sub EnableFormSkins()
        End Sub
    End Class
End Namespace

Namespace UserSkins
    Public NotInheritable Class BonusSkins
        Private Sub New()
        End Sub

        Public Shared Sub Register()
        End Sub
    End Class
End Namespace

Namespace LookAndFeel
    Public Class DefaultLookAndFeel
        Inherits Component

        Public ReadOnly Property LookAndFeel As New LookAndFeelSettings

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub
    End Class

    Public Class LookAndFeelSettings
        Public Property SkinName As String
    End Class
End Namespace

Namespace Utils
    Public Enum FormatType
        None
        Numeric
    End Enum
End Namespace
