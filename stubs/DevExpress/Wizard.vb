' Stand-in for DevExpress's XtraWizard, as the Backup Wizard uses it: a control that shows one
' page at a time from Pages, a header or an image strip with each page's texts, and a button bar
' with Back, Next, Cancel and Finish.

Namespace XtraWizard

    ''' <summary>
    ''' Shows one wizard page at a time inside a control with either a header or a side image strip,
    ''' plus a bar of Back, Next, Cancel and Finish buttons. Pages join the collection when they are
    ''' added as child controls or through AddRange, and the first page added becomes the selected
    ''' page without raising any event. Back and Next step through the collection by index using the
    ''' SelectedPage setter, which raises SelectedPageChanging, lets a handler cancel the move, and
    ''' then lays out the new page and resets the buttons. CustomizeCommandButtons is held back
    ''' until the parent form's Load fires. A change to a page's AllowNext or AllowBack reaches the
    ''' buttons only while that page is selected.
    ''' </summary>
    Public Class WizardControl
        Inherits Control
        Implements ISupportInitialize

        Private Const HeaderHeight As Integer = 64
        Private Const PageMargin As Integer = 16

        Private _selectedPage As BaseWizardPage
        Private _imageWidth As Integer = 164
        Private _formLoaded As Boolean

        Friend ReadOnly ButtonBar As New Panel With {.Dock = DockStyle.Bottom, .Height = 47}
        Private ReadOnly _prevButton, _nextButton, _cancelButton, _finishButton As WizardButton

        Public ReadOnly Property Pages As New WizardPageCollection(Me)
        Public ReadOnly Property HeaderImageOptions As New WizardImageOptions(Me)
        Public ReadOnly Property ImageOptions As New WizardImageOptions(Me)

        Public Event SelectedPageChanging(ByVal sender As Object, ByVal e As WizardPageChangingEventArgs)
        Public Event CustomizeCommandButtons(ByVal sender As Object, ByVal e As CustomizeCommandButtonsEventArgs)
        Public Event FinishClick(ByVal sender As Object, ByVal e As CancelEventArgs)

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
            Controls.Add(ButtonBar)
            _prevButton = New WizardButton(Me) With {.Text = "< Back"}
            _nextButton = New WizardButton(Me) With {.Text = "Next >"}
            _finishButton = New WizardButton(Me) With {.Text = "Finish"}
            _cancelButton = New WizardButton(Me) With {.Text = "Cancel"}
            ' Back and Next only change SelectedPage here, and no PrevClick, NextClick or
            ' SelectedPageChanged event is raised, unlike DevExpress, whose wizard raises each of
            ' these. Cancel gets no handler, so clicking it does nothing, whereas DevExpress
            ' raises CancelClick.
            AddHandler _prevButton.Click, Sub() MoveBy(-1)
            AddHandler _nextButton.Click, Sub() MoveBy(1)
            AddHandler _finishButton.Click, Sub() RaiseEvent FinishClick(Me, New CancelEventArgs())
            AddHandler ButtonBar.Resize, Sub() LayoutButtons()
        End Sub

        Public Property ImageWidth As Integer
            Get
                Return _imageWidth
            End Get
            Set(ByVal value As Integer)
                _imageWidth = value
                ShowSelectedPage()
            End Set
        End Property

        ''' <summary>
        ''' Setting it moves to that page as the buttons do: SelectedPageChanging may cancel it.
        ''' </summary>
        Public Property SelectedPage As BaseWizardPage
            Get
                Return _selectedPage
            End Get
            Set(ByVal value As BaseWizardPage)
                If value Is Nothing OrElse value Is _selectedPage Then Exit Property
                Dim e As New WizardPageChangingEventArgs(_selectedPage, value)
                RaiseEvent SelectedPageChanging(Me, e)
                If e.Cancel Then Exit Property
                _selectedPage = value
                ShowSelectedPage()
                CustomizeButtons()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Private Sub MoveBy(ByVal offset As Integer)
            Dim index As Integer = Pages.IndexOf(_selectedPage) + offset
            If index >= 0 AndAlso index < Pages.Count Then SelectedPage = Pages(index)
        End Sub

        ''' <summary>
        ''' Resets the buttons, then lets the form's handler change them for this page.
        ''' </summary>
        Private Sub CustomizeButtons()
            ResetButtons()
            If _formLoaded Then
                RaiseEvent CustomizeCommandButtons(Me, New CustomizeCommandButtonsEventArgs(_selectedPage, _prevButton, _nextButton, _cancelButton, _finishButton))
            End If
        End Sub

        ''' <summary>
        ''' Puts Back, Next, Cancel and Finish into their usual state for the selected page.
        ''' </summary>
        Private Sub ResetButtons()
            Dim finishing As Boolean = TypeOf _selectedPage Is CompletionWizardPage
            _prevButton.Visible = True
            _cancelButton.Visible = True
            _nextButton.Visible = Not finishing
            _finishButton.Visible = finishing
            UpdateAllowed(_selectedPage)
        End Sub

        Friend Sub UpdateAllowed(ByVal page As BaseWizardPage)
            If page Is Nothing OrElse page IsNot _selectedPage Then Exit Sub
            Dim index As Integer = Pages.IndexOf(page)
            _prevButton.Enabled = page.AllowBack AndAlso index > 0
            _nextButton.Enabled = page.AllowNext AndAlso index < Pages.Count - 1
        End Sub

        Private Sub LayoutButtons()
            Dim y As Integer = (ButtonBar.Height - _nextButton.Height) \ 2
            _cancelButton.Location = New Point(ButtonBar.Width - 85, y)
            _nextButton.Location = New Point(ButtonBar.Width - 170, y)
            _finishButton.Location = _nextButton.Location
            _prevButton.Location = New Point(ButtonBar.Width - 255, y)
        End Sub

        Private Function IsExterior(ByVal page As BaseWizardPage) As Boolean
            Return TypeOf page Is WelcomeWizardPage OrElse TypeOf page Is CompletionWizardPage
        End Function

        Private Sub ShowSelectedPage()
            For Each p As BaseWizardPage In Pages
                p.Visible = p Is _selectedPage
            Next
            If _selectedPage IsNot Nothing Then
                Dim bottom As Integer = Height - ButtonBar.Height - PageMargin \ 2
                If IsExterior(_selectedPage) Then
                    _selectedPage.Bounds = Rectangle.FromLTRB(_imageWidth + PageMargin, 56, Width - PageMargin, bottom)
                Else
                    _selectedPage.Bounds = Rectangle.FromLTRB(PageMargin, HeaderHeight + PageMargin \ 2, Width - PageMargin, bottom)
                End If
            End If
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            ShowSelectedPage()
        End Sub

        ''' <summary>
        ''' A page added as a child control joins Pages; the first one is shown without events.
        ''' </summary>
        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            Dim page As BaseWizardPage = TryCast(e.Control, BaseWizardPage)
            If page Is Nothing Then Exit Sub
            If Not Pages.Contains(page) Then Pages.Add(page)
            If _selectedPage Is Nothing Then _selectedPage = page
            ShowSelectedPage()
            ResetButtons()
        End Sub

        ''' <summary>
        ''' CustomizeCommandButtons is first raised once the form's own Load handlers have run.
        ''' </summary>
        Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
            MyBase.OnParentChanged(e)
            Dim form As Form = FindForm()
            If form IsNot Nothing Then
                AddHandler form.Load, Sub()
                                          _formLoaded = True
                                          CustomizeButtons()
                                      End Sub
            End If
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.Clear(SystemColors.Window)
            g.DrawLine(SystemPens.ControlDark, 0, ButtonBar.Top, Width, ButtonBar.Top)
            If _selectedPage Is Nothing Then Exit Sub
            If IsExterior(_selectedPage) Then
                Dim strip As New Rectangle(0, 0, _imageWidth, ButtonBar.Top)
                If ImageOptions.Image IsNot Nothing Then g.DrawImage(ImageOptions.Image, strip)
                Using titleFont As New Font(Font.FontFamily, 14, FontStyle.Bold)
                    TextRenderer.DrawText(g, _selectedPage.Text, titleFont, Rectangle.FromLTRB(strip.Right + PageMargin, PageMargin, Width - PageMargin, 56), ForeColor, TextFormatFlags.WordBreak)
                End Using
            Else
                Dim header As New Rectangle(0, 0, Width, HeaderHeight)
                If HeaderImageOptions.Image IsNot Nothing Then g.DrawImage(HeaderImageOptions.Image, header.Right - 56, 8, 48, 48)
                Using titleFont As New Font(Font, FontStyle.Bold)
                    TextRenderer.DrawText(g, _selectedPage.Text, titleFont, New Point(PageMargin, 12), ForeColor)
                End Using
                TextRenderer.DrawText(g, DirectCast(_selectedPage, WizardPage).DescriptionText, Font, Rectangle.FromLTRB(2 * PageMargin, 32, header.Right - 64, HeaderHeight), ForeColor, TextFormatFlags.WordBreak)
                g.DrawLine(SystemPens.ControlDark, 0, HeaderHeight, Width, HeaderHeight)
            End If
        End Sub
    End Class

    Public Class WizardImageOptions
        Private ReadOnly _owner As Control
        Private _image As Image

        Friend Sub New(ByVal owner As Control)
            _owner = owner
        End Sub

        Public Property Image As Image
            Get
                Return _image
            End Get
            Set(ByVal value As Image)
                _image = value
                _owner.Invalidate()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The pages in their order. A page added again moves to the end, so AddRange sets the order
    ''' of pages that were first added as child controls.
    ''' </summary>
    Public Class WizardPageCollection
        Inherits Collections.ObjectModel.Collection(Of BaseWizardPage)
        Private ReadOnly _owner As WizardControl

        Friend Sub New(ByVal owner As WizardControl)
            _owner = owner
        End Sub

        Public Sub AddRange(ByVal pages As BaseWizardPage())
            For Each page As BaseWizardPage In pages
                Remove(page)
                Add(page)
                If Not _owner.Controls.Contains(page) Then _owner.Controls.Add(page)
            Next
        End Sub
    End Class

    Public Class BaseWizardPage
        Inherits Panel

        Private _allowNext As Boolean = True
        Private _allowBack As Boolean = True

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw, True)
            BackColor = SystemColors.Window
        End Sub

        Public Property AllowNext As Boolean
            Get
                Return _allowNext
            End Get
            Set(ByVal value As Boolean)
                _allowNext = value
                UpdateWizardButtons()
            End Set
        End Property

        Public Property AllowBack As Boolean
            Get
                Return _allowBack
            End Get
            Set(ByVal value As Boolean)
                _allowBack = value
                UpdateWizardButtons()
            End Set
        End Property

        Private Sub UpdateWizardButtons()
            Dim wizard As WizardControl = TryCast(Parent, WizardControl)
            If wizard IsNot Nothing Then wizard.UpdateAllowed(Me)
        End Sub

        ''' <summary>
        ''' Sets a text that the page or its wizard draws, and repaints both.
        ''' </summary>
        Protected Sub SetShownText(ByRef field As String, ByVal value As String)
            field = value
            Invalidate()
            If Parent IsNot Nothing Then Parent.Invalidate()
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            If Parent IsNot Nothing Then Parent.Invalidate()
        End Sub
    End Class

    Public Class WizardPage
        Inherits BaseWizardPage
        Private _descriptionText As String = ""

        Public Property DescriptionText As String
            Get
                Return _descriptionText
            End Get
            Set(ByVal value As String)
                SetShownText(_descriptionText, value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Shows IntroductionText at its top and ProceedText at its foot.
    ''' </summary>
    Public Class WelcomeWizardPage
        Inherits BaseWizardPage
        Private _introductionText As String = ""
        Private _proceedText As String = ""

        Public Property IntroductionText As String
            Get
                Return _introductionText
            End Get
            Set(ByVal value As String)
                SetShownText(_introductionText, value)
            End Set
        End Property

        Public Property ProceedText As String
            Get
                Return _proceedText
            End Get
            Set(ByVal value As String)
                SetShownText(_proceedText, value)
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            TextRenderer.DrawText(e.Graphics, _introductionText, Font, ClientRectangle, ForeColor, TextFormatFlags.WordBreak)
            TextRenderer.DrawText(e.Graphics, _proceedText, Font, Rectangle.FromLTRB(0, Height - 20, Width, Height), ForeColor, TextFormatFlags.WordBreak)
        End Sub
    End Class

    ''' <summary>
    ''' Shows FinishText at its top, above its own controls.
    ''' </summary>
    Public Class CompletionWizardPage
        Inherits BaseWizardPage
        Private _finishText As String = ""

        Public Property FinishText As String
            Get
                Return _finishText
            End Get
            Set(ByVal value As String)
                SetShownText(_finishText, value)
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            TextRenderer.DrawText(e.Graphics, _finishText, Font, ClientRectangle, ForeColor, TextFormatFlags.WordBreak)
        End Sub
    End Class

    ''' <summary>
    ''' A button on the wizard's button bar, placed in the bar's coordinates.
    ''' </summary>
    Public Class WizardButton
        Inherits Button

        Public Sub New(ByVal wizard As WizardControl)
            Size = New Size(75, 23)
            wizard.ButtonBar.Controls.Add(Me)
        End Sub

        Public Sub SetText(ByVal text As String)
            Me.Text = text
        End Sub
    End Class

    Public Class WizardPageChangingEventArgs
        Inherits CancelEventArgs

        Public ReadOnly Property PrevPage As BaseWizardPage
        Public ReadOnly Property Page As BaseWizardPage

        Friend Sub New(ByVal prevPage As BaseWizardPage, ByVal page As BaseWizardPage)
            Me.PrevPage = prevPage
            Me.Page = page
        End Sub
    End Class

    Public Class CustomizeCommandButtonsEventArgs
        Inherits EventArgs

        Public ReadOnly Property Page As BaseWizardPage
        Public ReadOnly Property PrevButton As WizardButton
        Public ReadOnly Property NextButton As WizardButton
        Public ReadOnly Property CancelButton As WizardButton
        Public ReadOnly Property FinishButton As WizardButton

        Friend Sub New(ByVal page As BaseWizardPage, ByVal prevButton As WizardButton, ByVal nextButton As WizardButton, ByVal cancelButton As WizardButton, ByVal finishButton As WizardButton)
            Me.Page = page
            Me.PrevButton = prevButton
            Me.NextButton = nextButton
            Me.CancelButton = cancelButton
            Me.FinishButton = finishButton
        End Sub
    End Class

End Namespace
