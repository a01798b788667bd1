''' <summary>
''' Checks clsMyApp's Vietnamese text handling. Covered are: whether the system caption and status
''' fonts can show Unicode; converting form titles and tooltips to TCVN or unsigned text to match;
''' Unicode, TCVN and unsigned conversions; XML and SQL escaping; character-set checks; and
''' template-driven validation that names the failing controls. SetSystemFonts writes the font
''' records to the current user's registry and then calls checkFont. Each font case must therefore
''' be set before the title and tooltip calls that depend on it.
''' </summary>
Public Class TextTests
    Private Shared Sub SetSystemFonts(ByVal app As clsMyApp, ByVal caption As String, ByVal status As String)
        ' A LOGFONT starts with the height, then the face name in UTF-16.
        Dim prefix As Byte() = {&HF5, &HFF, &HFF, &HFF}
        Dim key As String = "Control Panel\Desktop\WindowMetrics"
        app.RegWriteRegistryWin(Microsoft.Win32.RegistryHive.CurrentUser, key, "CaptionFont", prefix.Concat(Text.Encoding.Unicode.GetBytes(caption)).ToArray())
        app.RegWriteRegistryWin(Microsoft.Win32.RegistryHive.CurrentUser, key, "StatusFont", prefix.Concat(Text.Encoding.Unicode.GetBytes(status)).ToArray())
        ' checkFont rereads these values and sets the glbIsFontUnicode flags that the title and
        ' tooltip results below follow.
        app.checkFont()
    End Sub

    <Fact>
    Public Sub TitleAndToolTipFontsFollowTheSystemFonts()
        Dim app As New clsMyApp
        ' Tahoma and Segoe UI both count as Unicode fonts, so the title stays as written.
        SetSystemFonts(app, "Tahoma", "Segoe UI")
        Assert.True(app.glbIsFontUnicode_FormTitle)
        Assert.True(app.glbIsFontUnicode_ToolTip)
        Dim frm As New Form With {.Name = "frmThu", .Text = "Hải quan"}
        app.SetTitleFont(frm)
        Assert.Equal("Hải quan", frm.Text)

        ' With Trebuchet MS the TCVN3 title flag is set and the title loses its diacritics: "Hải
        ' quan" becomes "Hai quan".
        SetSystemFonts(app, "Trebuchet MS", "Courier")
        Assert.True(app.glbIsFontUnicodeTCVN3_FormTitle)
        Assert.False(app.glbIsFontUnicode_ToolTip)
        app.SetTitleFont(frm)
        Assert.Equal("Hai quan", frm.Text)

        ' Courier is not a Unicode font, so the title is converted to TCVN.
        SetSystemFonts(app, "Courier", "Courier")
        Assert.False(app.glbIsFontUnicode_FormTitle)
        Dim frm2 As New Form With {.Name = "frmThu2", .Text = "Hải quan"}
        app.SetTitleFont(frm2)
        Assert.Equal(app.FontUnicode2TCVN("Hải quan"), frm2.Text)
        ' The converted title is cached by form name.
        Dim frm3 As New Form With {.Name = "frmThu2", .Text = "Khác"}
        app.SetTitleFont(frm3)
        Assert.Equal(app.FontUnicode2TCVN("Hải quan"), frm3.Text)

        Dim strip As New ToolStrip
        strip.Items.Add(New ToolStripButton("Lưu") With {.ToolTipText = "Lưu dữ liệu"})
        frm2.Controls.Add(strip)
        ' Courier as the status font clears the tooltip flag, so the tooltips of ToolStrip items
        ' inside the form are converted to TCVN.
        app.SetToolTipFont(frm2)
        Assert.Equal(app.FontUnicode2TCVN("Lưu dữ liệu"), strip.Items(0).ToolTipText)
        Dim tip As New ToolTip, box As New TextBox
        ' Sets the tip for one control, converted the same way.
        app.SetToolTipFontControl(tip, box, "Mã số")
        Assert.Equal(app.FontUnicode2TCVN("Mã số"), tip.GetToolTip(box))
    End Sub

    <Fact>
    Public Sub VietnameseTextConverts()
        Dim app As New clsMyApp
        Dim tcvn As String = app.FontUnicode2TCVN("Cục Hải quan Đà Nẵng")
        ' The TCVN form differs from the Unicode text and converts back without loss.
        Assert.NotEqual("Cục Hải quan Đà Nẵng", tcvn)
        Assert.Equal("Cục Hải quan Đà Nẵng", app.FontTCVN2Unicode(tcvn))
        Assert.Equal("Cuc Hai quan Da Nang", app.FontUnicode2Unsigned("Cục Hải quan Đà Nẵng"))
        ' The closing two letters come out as plain Y and D, like the other marked letters.
        Assert.Equal("CONG TY XAY DUNG SO 1 YD", app.FontUnicode2Unsigned("CÔNG TY XÂY DỰNG SỐ 1 ỴÐ"))
        ' Nothing converts to an empty string rather than to Nothing.
        Assert.Equal("", app.FontTCVN2Unicode(Nothing))

        Dim dt As New DataTable
        dt.Columns.Add("MA_HQ", GetType(String))
        dt.Columns.Add("TEN", GetType(String))
        dt.Columns.Add("SO", GetType(Integer))
        ' TEN also carries a dash and a non-breaking space, ChrW(160).
        dt.Rows.Add(app.FontUnicode2TCVN("Mã" & vbCrLf & "1"), app.FontUnicode2TCVN("Tên" & vbCrLf & "dài–" & ChrW(160)), 5)
        dt.Rows.Add(DBNull.Value, DBNull.Value, 6)
        ' Converts the table in place. MA_HQ keeps its CR LF, while TEN loses it along with the
        ' dash and ChrW(160), giving "Têndài". DBNull stays DBNull.
        app.ConvertDataRowTCVNToUni(dt)
        Assert.Equal("Mã" & vbCrLf & "1", dt.Rows(0)("MA_HQ"))
        Assert.Equal("Têndài", dt.Rows(0)("TEN"))
        Assert.True(IsDBNull(dt.Rows(1)("TEN")))

        ' LF and the dash are dropped; a non-string such as 5 comes back as it is.
        Assert.Equal("ab", app.ReplaceAddHocCharacter("a" & vbLf & "–b"))
        Assert.Equal(5, app.ReplaceAddHocCharacter(5))
        ' Characters pass through until glbCHU_HOA is "1"; then chuyenCHU_HOA gives upper case.
        Assert.Equal("a"c, app.chuyenCHU_HOA("a"c))
        app.glbCHU_HOA = "1"
        Assert.Equal("A"c, app.chuyenCHU_HOA("a"c))
    End Sub

    <Fact>
    Public Sub XmlValuesByType()
        Dim app As New clsMyApp
        ' StringType trims and escapes <, > and &; an empty string stays empty.
        Assert.Equal("a&lt;b&gt;&amp;c", app.XMLData(" a<b>&c ", clsMyApp.MyDataType.StringType))
        Assert.Equal("", app.XMLData("", clsMyApp.MyDataType.StringType))
        Assert.Equal("12.5", app.XMLData("12.5", clsMyApp.MyDataType.NumericType))
        ' Non-numeric input gives "" under NumericType but "0" under NumericType0.
        Assert.Equal("", app.XMLData("x", clsMyApp.MyDataType.NumericType))
        Assert.Equal("0", app.XMLData("x", clsMyApp.MyDataType.NumericType0))
        ' The day comes first: "05/06/2023" is 5 June, returned as CStr of that date; unparseable
        ' text gives "".
        Assert.Equal(CStr(New Date(2023, 6, 5)), app.XMLData("05/06/2023", clsMyApp.MyDataType.DateType))
        Assert.Equal("", app.XMLData("không", clsMyApp.MyDataType.DateType))
        ' MsgXMLData2TCVN trims, converts to TCVN and also escapes the apostrophe and the quote.
        Assert.Equal(app.FontUnicode2TCVN("Hải") & " &lt;&apos;&quot;&amp;&gt;", app.MsgXMLData2TCVN(" Hải <'""&> "))
        ' Single quotes are doubled for SQL literals; Nothing stays Nothing.
        Assert.Equal("it''s", app.SQLStdString("it's"))
        Assert.Null(app.SQLStdString(Nothing))
    End Sub

    <Fact>
    Public Sub CharacterSetsAcceptAndStrip()
        Dim app As New clsMyApp
        ' Upper-case letters, digits, space, hyphen, slash and dot pass. Lower case fails, and
        ' Replace_Kytu_an removes it: "AbC" becomes "AC".
        Assert.True(app.isCheck_Kytu_an("ABC 123-/."))
        Assert.False(app.isCheck_Kytu_an("Abc"))
        Assert.Equal("AC", app.Replace_Kytu_an("AbC"))
        ' Vietnamese letters pass but € does not; Replace_Kytu_V strips the € and keeps the
        ' trailing space.
        Assert.True(app.isCheck_Kytu_V("Hải quan Đà Nẵng"))
        Assert.False(app.isCheck_Kytu_V("giá €"))
        Assert.Equal("giá ", app.Replace_Kytu_V("giá €"))
    End Sub

    <Fact>
    Public Sub TemplateFieldsAreCheckedAndFailingControlsNamed()
        Dim app As New clsMyApp
        app.glbTemplateXML_Path = Path.Combine(StartupFolder, "TemplateXML")
        Directory.CreateDirectory(app.glbTemplateXML_Path)
        ' The template for "THU" is EDI_THU.xml. Items lists the header fields with their check
        ' type, an or v, and Items_Detail lists the detail fields.
        File.WriteAllText(Path.Combine(app.glbTemplateXML_Path, "EDI_THU.xml"),
            "<Root><Items><Field><Name>TEN</Name><Type>an</Type></Field><Field><Name>SO</Name><Type>an</Type></Field>" &
            "<Field><Name>GHICHU</Name><Type>v</Type></Field><Field><Name>KHAC</Name><Type>an</Type></Field></Items>" &
            "<Items_Detail><Items><Field><Name>TEN_HANG</Name><Type>an</Type></Field></Items></Items_Detail></Root>")
        Dim ds As New DataSet, dsHang As New DataSet
        Dim t As DataTable = ds.Tables.Add()
        t.Columns.Add("TEN") : t.Columns.Add("SO") : t.Columns.Add("GHICHU") : t.Columns.Add("KHAC")
        t.Rows.Add("abc", "123", "Ghi chú €", "xyz")
        Dim h As DataTable = dsHang.Tables.Add()
        h.Columns.Add("TEN_HANG")
        h.Rows.Add("HANG 1") : h.Rows.Add("hàng 2")
        Dim frm As New Form, pnl As New Panel
        pnl.Controls.Add(New TextBox With {.Name = "txtTEN"})
        pnl.Controls.Add(New TextBox With {.Name = "txtGHICHU"})
        frm.Controls.Add(pnl)

        ' TEN ("abc") fails the an check, and its control txtTEN, nested in the panel, is
        ' reported. errs(1) is Nothing, although KHAC ("xyz") is lower case too and has no
        ' control.
        Dim errs As String() = app.isValide_an(ds, dsHang, "THU", frm)
        Assert.Equal("txtTEN", errs(0))
        Assert.Null(errs(1))
        ' GHICHU fails the v check because of the €.
        Assert.Equal("txtGHICHU", app.isValide_V(ds, "THU", frm)(0))
        ' "1" switches to the detail fields in dsHang: "hàng 2" fails, and the field name TEN_HANG
        ' is returned rather than a control name.
        Dim errsHang As String() = app.isValide_an(ds, dsHang, "THU", frm, "1")
        Assert.Equal("TEN_HANG", errsHang(0))
        Assert.Null(errsHang(1))
    End Sub
End Class
