' Stand-in for the DevExpress editors the Backup Wizard uses, each on its Windows Forms
' counterpart. A Properties object holds the settings the forms give it, and takes
' BeginInit/EndInit as the designer calls them.

Namespace XtraEditors

    Public Class EditorProperties
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' A back color that reaches its control only while Options.UseBackColor is set.
    ''' </summary>
    Public Class ControlAppearance
        Private ReadOnly _owner As Control
        Private _backColor As Color

        Public ReadOnly Property Options As ControlAppearanceOptions

        Friend Sub New(ByVal owner As Control)
            _owner = owner
            Options = New ControlAppearanceOptions(Me)
        End Sub

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(ByVal value As Color)
                ' Setting BackColor in this stub leaves Options.UseBackColor unchanged, so the
                ' color shows only once UseBackColor is set. DevExpress sets UseBackColor to True
                ' when BackColor is assigned.
                _backColor = value
                Apply()
            End Set
        End Property

        Friend Sub Apply()
            If Options.UseBackColor Then _owner.BackColor = _backColor
        End Sub
    End Class

    Public Class ControlAppearanceOptions
        Private ReadOnly _appearance As ControlAppearance
        Private _useBackColor As Boolean

        Friend Sub New(ByVal appearance As ControlAppearance)
            _appearance = appearance
        End Sub

        Public Property UseBackColor As Boolean
            Get
                Return _useBackColor
            End Get
            Set(ByVal value As Boolean)
                _useBackColor = value
                _appearance.Apply()
            End Set
        End Property
    End Class

    Public Class LabelControl
        Inherits Label

        Public Sub New()
            AutoSize = True
        End Sub
    End Class

    ''' <summary>
    ''' In this stub it derives from the Windows Forms Button, so WizardDriver's FindButton and
    ''' PerformClick reach it. DevExpress's SimpleButton does not derive from Button.
    ''' </summary>
    Public Class SimpleButton
        Inherits Button
    End Class

    Public Class CheckEdit
        Inherits CheckBox

        Public ReadOnly Property Properties As CheckEditProperties

        Public Sub New()
            Properties = New CheckEditProperties(Me)
        End Sub
    End Class

    Public Class CheckEditProperties
        Inherits EditorProperties
        Private ReadOnly _owner As CheckEdit

        Friend Sub New(ByVal owner As CheckEdit)
            _owner = owner
        End Sub

        Public Property Caption As String
            Get
                Return _owner.Text
            End Get
            Set(ByVal value As String)
                _owner.Text = value
            End Set
        End Property
    End Class

    Public Class ComboBoxEdit
        Inherits ComboBox

        Public ReadOnly Property Properties As ComboBoxEditProperties

        Public Sub New()
            Properties = New ComboBoxEditProperties(Me)
        End Sub
    End Class

    Public Class ComboBoxEditProperties
        Inherits EditorProperties
        Private ReadOnly _owner As ComboBoxEdit

        Public ReadOnly Property Buttons As New Controls.EditorButtonCollection

        Friend Sub New(ByVal owner As ComboBoxEdit)
            _owner = owner
        End Sub

        Public ReadOnly Property Items As ComboBox.ObjectCollection
            Get
                Return _owner.Items
            End Get
        End Property

        ''' <summary>
        ''' DisableTextEditor makes the box pick-only.
        ''' </summary>
        Public Property TextEditStyle As Controls.TextEditStyles
            Get
                Return If(_owner.DropDownStyle = ComboBoxStyle.DropDownList, Controls.TextEditStyles.DisableTextEditor, Controls.TextEditStyles.Standard)
            End Get
            Set(ByVal value As Controls.TextEditStyles)
                _owner.DropDownStyle = If(value = Controls.TextEditStyles.DisableTextEditor, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property
    End Class

    Public Class ListBoxControl
        Inherits ListBox
        Implements ISupportInitialize

        Public ReadOnly Property Appearance As ControlAppearance

        Public Sub New()
            Appearance = New ControlAppearance(Me)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class TextEdit
        Inherits TextBox

        Public ReadOnly Property Properties As TextEditProperties

        Public Sub New()
            Properties = New TextEditProperties(Me)
        End Sub
    End Class

    Public Class TextEditProperties
        Inherits EditorProperties
        Private ReadOnly _owner As TextEdit

        Public ReadOnly Property Appearance As ControlAppearance

        Friend Sub New(ByVal owner As TextEdit)
            _owner = owner
            Appearance = New ControlAppearance(owner)
        End Sub

        Public Property [ReadOnly] As Boolean
            Get
                Return _owner.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                _owner.ReadOnly = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A multi-line TextEdit. Its one caller, the backup report, shows a log in it and by its own
    ''' comment wants it read-only, so it takes no typing.
    ''' </summary>
    Public Class MemoEdit
        Inherits TextEdit

        Public Property UseOptimizedRendering As Boolean

        Public Sub New()
            Multiline = True
            ScrollBars = ScrollBars.Vertical
            ' This stub makes the memo read-only from construction, unlike DevExpress's MemoEdit,
            ' which accepts typing until Properties.ReadOnly is set.
            [ReadOnly] = True
        End Sub
    End Class

    ''' <summary>
    ''' A 0 to 100 bar for EditValue. With ShowTitle it writes the value on the bar: as a
    ''' percentage with PercentView, otherwise through DisplayFormat.FormatString.
    ''' </summary>
    Public Class ProgressBarControl
        Inherits Control

        Private _editValue As Object = 0

        Public ReadOnly Property Properties As New ProgressBarProperties

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        End Sub

        Public Property EditValue As Object
            Get
                Return _editValue
            End Get
            Set(ByVal value As Object)
                _editValue = value
                Invalidate()
            End Set
        End Property

        Private ReadOnly Property BarValue As Decimal
            Get
                Return Math.Max(0D, Math.Min(100D, Convert.ToDecimal(_editValue)))
            End Get
        End Property

        Friend ReadOnly Property DisplayText As String
            Get
                If Properties.PercentView Then Return BarValue.ToString("0") & "%"
                If String.IsNullOrEmpty(Properties.DisplayFormat.FormatString) Then Return BarValue.ToString()
                Return String.Format(Properties.DisplayFormat.FormatString, BarValue)
            End Get
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim inner As New Rectangle(1, 1, Width - 2, Height - 2)
            e.Graphics.Clear(SystemColors.Window)
            e.Graphics.FillRectangle(SystemBrushes.Highlight, New Rectangle(inner.X, inner.Y, CInt(inner.Width * BarValue / 100D), inner.Height))
            e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1)
            If Properties.ShowTitle Then
                TextRenderer.DrawText(e.Graphics, DisplayText, Font, ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            End If
        End Sub
    End Class

    Public Class ProgressBarProperties
        Inherits EditorProperties

        Public Property PercentView As Boolean = True
        Public Property ShowTitle As Boolean
        Public Property [Step] As Integer
        Public ReadOnly Property DisplayFormat As New DisplayFormatOptions
    End Class

    Public Class DisplayFormatOptions
        Public Property FormatType As Utils.FormatType
        Public Property FormatString As String = ""
    End Class

End Namespace

Namespace XtraEditors.Controls

    Public Enum TextEditStyles
        Standard
        DisableTextEditor
    End Enum

    Public Enum ButtonPredefines
        Combo
    End Enum

    Public Class EditorButton
        Public ReadOnly Property Kind As ButtonPredefines

        Public Sub New(ByVal kind As ButtonPredefines)
            Me.Kind = kind
        End Sub
    End Class

    ''' <summary>
    ''' The buttons an editor is given; the combo box draws its own drop-down button.
    ''' </summary>
    Public Class EditorButtonCollection
        Inherits Collections.ObjectModel.Collection(Of EditorButton)

        Public Sub AddRange(ByVal buttons As EditorButton())
            For Each b As EditorButton In buttons
                Add(b)
            Next
        End Sub
    End Class

End Namespace
