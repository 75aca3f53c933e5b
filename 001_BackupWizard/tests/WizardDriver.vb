' The forms share one display and the library's Shared run state, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the wizard as a user does: clicks its buttons by their captions, pumps its messages
''' and answers the message boxes it shows.
''' </summary>
Friend Module WizardDriver

    Public Function OpenWizard() As Wizard
        Dim w As New Wizard
        w.Show()
        Application.DoEvents()
        Return w
    End Function

    Public Function FindButton(ByVal parent As Control, ByVal caption As String) As Button
        For Each child As Control In parent.Controls
            If TypeOf child Is Button AndAlso child.Text = caption AndAlso child.Visible Then Return DirectCast(child, Button)
            Dim found As Button = FindButton(child, caption)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Public Sub Click(ByVal form As Form, ByVal caption As String)
        Dim button As Button = FindButton(form, caption)
        Assert.True(button IsNot Nothing AndAlso button.Enabled, "No enabled button """ & caption & """ is shown.")
        button.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Runs the action, closing each message box it shows; returns them as "caption: text".
    ''' </summary>
    Public Function MessagesShownBy(ByVal action As Action) As List(Of String)
        Dim shown As New List(Of String)
        Using answer As New System.Windows.Forms.Timer With {.Interval = 50}
            AddHandler answer.Tick,
                Sub()
                    For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                        Dim text As Object = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                        shown.Add(box.Text & ": " & CStr(text))
                        box.Close()
                    Next
                End Sub
            answer.Start()
            action()
            Application.DoEvents()
        End Using
        Return shown
    End Function

End Module
