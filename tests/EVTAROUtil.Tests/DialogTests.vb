''' <summary>
''' Checks the message boxes, the error dialogs and the cloud account dialog of clsMyApp by
''' answering them through Dialogs. Each step is queued before the blocking call and runs once its
''' form is on top. A step presses a named button, the form's AcceptButton (Enter) or its
''' CancelButton (Esc). The message boxes return the usual VB result codes: 1 for OK, 2 for Cancel,
''' 6 for Yes and 7 for No. The style and default arguments use the VB values: 3 is Yes/No/Cancel, 4
''' is Yes/No, 256 makes the second button the default and 512 the third.
''' </summary>
Public Class DialogTests
    <Fact>
    Public Sub MsgBoxReturnsTheCodeOfTheButtonPressed()
        ' No database connection is needed for dialogs, so a plain new clsMyApp is used.
        Dim app As New clsMyApp
        Dim shown As String = ""
        Dialogs.Expect(Of frmMsgBox)(Sub(f)
                                         shown = Dialogs.Find(f, "lblMsg").Text
                                         ' A message with no style shows only OK: the Yes button
                                         ' stays hidden.
                                         Assert.False(Dialogs.Find(f, "cmdYes").Visible)
                                         Dialogs.AssertButtonsShowInFull(f)
                                         Dialogs.Press(f, "cmdOK")
                                     End Sub)
        Assert.Equal(1L, app.MsgBox("Đã lưu"))
        Assert.Equal("Đã lưu", shown)
        ' Enter presses the default button: the second for 256, the third for 512.
        Dialogs.Expect(Of frmMsgBox)(Sub(f) f.AcceptButton.PerformClick())
        ' Yes/No with the second button as default: Enter presses No, giving 7.
        Assert.Equal(7L, app.MsgBox("Xóa?", 4, 256))
        Dialogs.Expect(Of frmMsgBox)(Sub(f) f.AcceptButton.PerformClick())
        ' With default 0 the first button, Yes, is the default and Enter gives 6.
        Assert.Equal(6L, app.MsgBox("Xóa?", 4, 0))
        Dialogs.Expect(Of frmMsgBox)(Sub(f) f.AcceptButton.PerformClick())
        ' Yes/No/Cancel with the third button as default: Enter presses Cancel, giving 2.
        Assert.Equal(2L, app.MsgBox("Lưu trước khi đóng?", 3, 512))
        ' Esc presses the Cancel button. A line a little over 15 characters still shows both buttons.
        Dialogs.Expect(Of frmMsgBox)(Sub(f)
                                         Dialogs.AssertButtonsShowInFull(f)
                                         f.CancelButton.PerformClick()
                                     End Sub)
        ' On a Yes/No box, Esc gives 7, the same code as No.
        Assert.Equal(7L, app.MsgBox("Xóa tờ khai này?", 4))
        Dialogs.Click(Of frmMsgBox)("cmdNo")
        Assert.Equal(7L, app.MsgBox("Lưu trước khi đóng?", 3))
        Dialogs.Done()
    End Sub

    <Fact>
    Public Sub MsgBox1UsesTheSameCodes()
        Dim app As New clsMyApp
        Dialogs.Expect(Of frmMsgBox1)(Sub(f)
                                          Assert.True(Dialogs.Find(f, "cmdCancel").Visible)
                                          Assert.True(Dialogs.Find(f, "cmdYes").Left >= 0)
                                          f.AcceptButton.PerformClick()
                                      End Sub)
        ' The second button of Yes/No/Cancel is No, so Enter gives 7.
        Assert.Equal(7L, app.MsgBox1("Lưu trước khi đóng?", MessageStyle.MsgQuestionYesNoCancel, MessageDefaultCommand.vbMsgDefaultButton2))
        Dialogs.Expect(Of frmMsgBox1)(Sub(f)
                                          Dialogs.AssertButtonsShowInFull(f)
                                          Dialogs.Press(f, "cmdYes")
                                      End Sub)
        ' MsgQuestionSaveAs shows a Yes button, and pressing it gives 6.
        Assert.Equal(6L, app.MsgBox1("Xóa tờ khai này?", MessageStyle.MsgQuestionSaveAs))
        Dialogs.Expect(Of frmMsgBox1)(Sub(f) f.AcceptButton.PerformClick())
        Assert.Equal(1L, app.MsgBox1("Xong", MessageStyle.MsgInformation))
        Dialogs.Done()
    End Sub

    <Fact>
    Public Sub ErrHandleLogsTheErrorAndShowsIt()
        Dim app As New clsMyApp
        ' With IS_EVTARO False, errors go to frmErrHandle1, and its send button is expected to
        ' stay hidden.
        app.IS_EVTARO = False
        Dim shown As String = "", sendVisible As Boolean = True
        Dialogs.Expect(Of frmErrHandle1)(Sub(f)
                                             shown = Dialogs.Find(f, "lblMsg").Text & "|" & Dialogs.Find(f, "txtChiTiet").Text
                                             sendVisible = Dialogs.Find(f, "cmdGuiLoi").Visible
                                             Dialogs.Press(f, "cmdDong")
                                         End Sub)
        app.ErrHandle(New InvalidOperationException("Không mở được tệp"), "DocTep", "Tệp cấu hình")
        Dialogs.Done()
        ' The label shows the caption and then the message on a second line. The details box
        ' begins with the exception's type name.
        Assert.StartsWith("Tệp cấu hình" & vbCrLf & "Không mở được tệp|System.InvalidOperationException", shown)
        Assert.False(sendVisible)
        ' The log holds the source name, the caption and the message on consecutive lines.
        Assert.Contains("DocTep" & vbCrLf & "Tệp cấu hình" & vbCrLf & "Không mở được tệp", LogText())
    End Sub

    <Fact>
    Public Sub FailingLibraryCallShowsTheErrorDialog()
        Dim app As New clsMyApp
        app.IS_EVTARO = True
        Dim shown As String = ""
        Dialogs.Expect(Of frmErrHandle)(Sub(f)
                                            shown = Dialogs.Find(f, "lblMsg").Text
                                            Assert.True(Dialogs.Find(f, "cmdGuiLoi").Visible)
                                            Dialogs.Press(f, "cmdDong")
                                        End Sub)
        ' A path to a file that does not exist makes CallProcess fail. The dialog and the log
        ' entry name the method.
        app.CallProcess(Path.Combine(StartupFolder, "khong-co-tep"))
        Dialogs.Done()
        Assert.NotEqual("", shown)
        Assert.Contains("CallProcess", LogText())
    End Sub

    <Fact>
    Public Sub CloudAccountNeedsBothFieldsBeforeItIsValid()
        Dim app As New clsMyApp
        ' The account name is prefilled. An empty password is rejected with a warning, and the
        ' same dialog is then answered again.
        Dialogs.Expect(Of frmTaiKhoanEVTAROCloud)(Sub(f)
                                                      Assert.Equal("EVTARO", Dialogs.Find(f, "txtAccName").Text)
                                                      Dialogs.Find(f, "txtAccName").Text = "congty"
                                                      Dialogs.Find(f, "txtAccPass").Text = ""
                                                      Dialogs.Press(f, "cmdOK")
                                                  End Sub)
        ' The warning appears between the two account dialogs, so its step is queued between them.
        Dim warning = Dialogs.ReadThenClick(Of frmMsgBox)("cmdOK")
        Dialogs.Expect(Of frmTaiKhoanEVTAROCloud)(Sub(f)
                                                      Dialogs.Find(f, "txtAccPass").Text = "mk1"
                                                      Dialogs.Press(f, "cmdOK")
                                                  End Sub)
        Assert.True(app.CauHinhTaiKhoanEVTAROCloud())
        Dialogs.Done()
        Assert.Equal("Bạn phải nhập mật khẩu", warning.Value)
        Assert.True(app.ValidCloud)
        Assert.Equal("congty", app.AccName)
        Assert.Equal("mk1", app.AccPass)

        ' Closing the dialog returns False and clears ValidCloud, even though the previous call
        ' had set it.
        Dialogs.Click(Of frmTaiKhoanEVTAROCloud)("cmdDong")
        Assert.False(app.CauHinhTaiKhoanEVTAROCloud())
        Dialogs.Done()
        Assert.False(app.ValidCloud)
    End Sub
End Class
