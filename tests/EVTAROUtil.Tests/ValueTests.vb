''' <summary>
''' Checks clsMyApp's value helpers: rounding away from zero; defaults for DBNull, empty or
''' non-numeric input; dates cut by the positions in a format string and reformatted; and the
''' customs office read from the current setting, with a timing bound on WaitSeconds.
''' </summary>
Public Class ValueTests
    <Fact>
    Public Sub NumbersRoundAwayFromZeroAndNullsBecomeDefaults()
        Dim app As New clsMyApp
        ' Midpoints go away from zero: 2.5 gives 3, -2.5 gives -3, and "3.455" to 2 places gives
        ' 3.46. Non-numeric input comes back unchanged.
        Assert.Equal(3.0, app.myRound(2.5))
        Assert.Equal(-3.0, app.myRound(-2.5))
        Assert.Equal(3.46, app.myRound("3.455", 2))
        Assert.Equal("x", app.myRound("x"))
        Assert.Equal(0.0, app.checkNumber(DBNull.Value))
        Assert.Equal(0.0, app.checkNumber("abc"))
        Assert.Equal(12.5, app.checkNumber("12.5"))
        Assert.Equal("", app.checkNullString(DBNull.Value))
        Assert.Equal(0, app.checkNullNumber(""))
        ' "2.5" gives 2, not the 3 that myRound would give.
        Assert.Equal(2, app.checkNullNumber("2.5"))
        Assert.Equal("d", app.checkEmtySetDefault(DBNull.Value, "d"))
        Assert.Equal("d", app.checkEmtySetDefault("", "d"))
        Assert.Equal("v", app.checkEmtySetDefault("v", "d"))
    End Sub

    <Fact>
    Public Sub DatesAreCutByFormatPositions()
        Dim app As New clsMyApp
        Assert.Equal(New Date(2023, 12, 25), app.StringToDate("25/12/2023", "dd/MM/yyyy"))
        Assert.Equal(New Date(2023, 12, 25), app.StringToDate("2023-12-25", "yyyy-MM-dd"))
        Assert.Equal("2023-12-25", app.StrDateMMDDYYYYToStrDateYYYYMMDD("12/25/2023 10:30:00"))
        ' Month and day are not zero-padded.
        Assert.Equal("2023-1-5", app.StrDateMMDDYYYYToStrDateYYYYMMDD("1/5/2023 10:30"))
    End Sub

    <Fact>
    Public Sub CustomsOfficeComesFromCurrentSetting()
        Dim app As New clsMyApp
        app.Key_MaHQ = "X34Y" : app.Key_TenHQ = "Chi cục"
        app.GetHQCurrThietLap()
        Assert.Equal("Chi cục", app.Key_TenHQCurr)
        ' "34" is taken from "X34Y" after GetHQCurrThietLap; a current code too short, such as
        ' "X", gives "".
        Assert.Equal("34", app.getCucHQ(0))
        app.Key_MaHQCurr = "X"
        Assert.Equal("", app.getCucHQ(0))
        Dim start As Date = Now
        app.WaitSeconds(0)
        app.WaitSeconds(1)
        Assert.True((Now - start).TotalSeconds < 2)
    End Sub
End Class
