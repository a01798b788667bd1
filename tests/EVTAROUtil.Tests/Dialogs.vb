''' <summary>
''' Answers the dialogs a test opens, as a user would: each step waits until a form of its type is
''' the newest open form, then acts on it (types into its boxes, clicks a button).
''' </summary>
Public Class Dialogs
    Private Shared steps As New Queue(Of KeyValuePair(Of Type, Action(Of Form)))
    Private Shared WithEvents timer As New Timer With {.Interval = 30}
    Private Shared waited As Integer
    Public Shared Seen As New List(Of String)

    Public Shared Sub Expect(Of T As Form)(ByVal act As Action(Of T))
        steps.Enqueue(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f) act(CType(f, T))))
        waited = 0
        timer.Start()
    End Sub

    ''' <summary>Clicks the named button of the next dialog of type T.</summary>
    Public Shared Sub Click(Of T As Form)(ByVal buttonName As String)
        Expect(Of T)(Sub(f) Press(f, buttonName))
    End Sub

    '''<summary>Reads the message label of the next dialog of type T, then clicks the named button.</summary>
    Public Shared Function ReadThenClick(Of T As Form)(ByVal buttonName As String) As Runtime.CompilerServices.StrongBox(Of String)
        Dim shown As New Runtime.CompilerServices.StrongBox(Of String)("")
        Expect(Of T)(Sub(f)
                         shown.Value = Find(f, "lblMsg").Text
                         Press(f, buttonName)
                     End Sub)
        Return shown
    End Function

    Public Shared Sub Press(ByVal f As Form, ByVal buttonName As String)
        CType(Find(f, buttonName), Button).PerformClick()
    End Sub

    ''' <summary>Fails when a shown button of the form does not lie wholly inside its client area.</summary>
    Public Shared Sub AssertButtonsShowInFull(ByVal f As Form)
        For Each name As String In New String() {"cmdOK", "cmdYes", "cmdNo", "cmdCancel"}
            Dim b As Control = Find(f, name)
            If b.Visible Then Assert.True(f.ClientRectangle.Contains(f.RectangleToClient(b.RectangleToScreen(b.ClientRectangle))), name & " is cut off")
        Next
    End Sub

    Public Shared Function Find(ByVal f As Form, ByVal name As String) As Control
        Return f.Controls.Find(name, True)(0)
    End Function

    ''' <summary>Fails the test when a step was never reached, and forgets the rest.</summary>
    Public Shared Sub Done()
        Dim left As Integer = steps.Count
        steps.Clear()
        timer.Stop()
        Assert.Equal(0, left)
    End Sub

    Private Shared Sub timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer.Tick
        If Application.OpenForms.Count = 0 Then Exit Sub
        Dim top As Form = Application.OpenForms(Application.OpenForms.Count - 1)
        If Not top.Visible Then Exit Sub
        If steps.Count > 0 AndAlso steps.Peek().Key Is top.GetType() Then
            waited = 0
            Seen.Add(top.Name & ": " & top.Text)
            ' Run from the dialog's message loop, not inside this tick, so a dialog the action opens
            ' is answered by later ticks.
            top.BeginInvoke(steps.Dequeue().Value, top)
        Else
            ' A dialog nobody expected, or one left open: closed after about 5 s so no test hangs.
            waited += 1
            If waited > 160 Then
                waited = 0
                Seen.Add("unexpected " & top.Name)
                top.Close()
            End If
        End If
    End Sub
End Class
