Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit
Imports GarbeVik.clsMyAppParent

Public Class HelperTests
    ''' <summary>
    ''' The same sentence in both encodings. The dash and the numero sign are outside the mapping
    ''' and pass through unchanged both ways.
    ''' </summary>
    Private Const Unicode As String = "Cộng hoà xã hội chủ nghĩa Việt Nam – Đà Nẵng № 5"
    Private Const Tcvn3 As String = "Céng hoµ x· héi chñ nghÜa ViÖt Nam – §µ N½ng № 5"
    Private Const WindowMetrics As String = "Control Panel\Desktop\WindowMetrics"
    Private ReadOnly app As New GarbeVik.clsMyAppParent

    <Fact>
    Public Sub VietnameseText_Tcvn3Unicode_Unsigned()
        ' Each conversion direction has two method names, and both must give the same result.
        Assert.Equal(Tcvn3, app.ConvertFontUnicode2TCVN(Unicode))
        Assert.Equal(Tcvn3, app.FontUnicode2TCVN(Unicode))
        Assert.Equal(Unicode, app.ConvertFontTCVN2Unicode(Tcvn3))
        Assert.Equal(Unicode, app.FontTCVN2Unicode(Tcvn3))
        ' Both Đ and Ð map to D, and only the diacritics go, so letter case is kept.
        Const upper As String = "KHU VỰC ĐƯỜNG Ỵ, Ð; Ý kiến"
        Assert.Equal("KHU VUC DUONG Y, D; Y kien", app.ConvertFontUnicode2Unsigned(upper))
        Assert.Equal("KHU VUC DUONG Y, D; Y kien", app.FontUnicode2Unsigned(upper))
        Assert.Equal("Cong hoa xa hoi chu nghia Viet Nam – Da Nang № 5", app.ConvertFontUnicode2Unsigned(Unicode))
    End Sub

    <Fact>
    Public Sub ConfigFile_ReadWrite_MissingNodes_Defaults()
        ' A fresh temporary folder stands as AppStartupPath, so the config file starts out absent.
        app.AppStartupPath = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(app.AppStartupPath)
        ' With Nothing as the first argument, reads go to the config file, which yields its
        ' defaults: sa, 7, EINVOICENET and 1 for these nodes.
        Assert.Equal("sa", app.RegReadRegistry(Nothing, "Login", "User", "sa"))
        Assert.Equal("7", app.readNodeFileConfig("Root/BackUp/KhoangThoiGianBackUp"))
        Assert.Equal("EINVOICENET", app.readNodeFileConfig("Root/Login/DataBaseName"))
        Assert.Equal("1", app.readNodeFileConfig("Root/DialUp/TuDongLayIP"))
        Assert.True(app.RegWriteRegistry(Nothing, "Login", "User", "Nguyễn <A>"))
        ' Section and key match without regard to case, and a value with < and > round-trips
        ' intact.
        Assert.Equal("Nguyễn <A>", app.RegReadRegistry(Nothing, "login", "user", "sa"))
        app.writeNodeFileConfig("Root/Login/UserID", "admin")
        app.writeNodeFileConfig("Root/Login/Port", "8080")
        app.writeNodeFileConfig("Root/CongKy/Url", "http://localhost:8080/")
        ' A second instance on the same path sees the written values, so they live in the file.
        Dim reread As New GarbeVik.clsMyAppParent With {.AppStartupPath = app.AppStartupPath}
        Assert.Equal("admin", reread.readNodeFileConfig("Root/Login/UserID"))
        Assert.Equal("8080", reread.readNodeFileConfig("Root/Login/Port"))
        Assert.Equal("http://localhost:8080/", reread.readNodeFileConfig("Root/CongKy/Url"))
        ' An unknown node gives Nothing rather than a default.
        Assert.Null(reread.readNodeFileConfig("Root/Login/Nope"))
        ' Recreating the file resets it to defaults: UserID is back to sa and the CongKy node is
        ' gone.
        reread.CreateEinvoiceConfigFile()
        Assert.Equal("sa", app.readNodeFileConfig("Root/Login/UserID"))
        Assert.Null(app.readNodeFileConfig("Root/CongKy/Url"))
        Directory.Delete(app.AppStartupPath, True)
    End Sub

    <Fact>
    Public Sub WindowsRegistry_ReadWrite_Defaults_BinaryHex()
        ' Both this HKCU key and the HKLM key that SaveSetHLM writes are removed in Finally, even
        ' when an Assert fails.
        Const key As String = "Software\GarbeVikTests"
        Try
            Assert.True(app.RegWriteRegistryWin(RegistryHive.CurrentUser, key, "TenDN", "Công ty ABC"))
            Assert.Equal("Công ty ABC", app.RegReadRegistryWin(RegistryHive.CurrentUser, key, "TenDN"))
            Assert.Equal("Công ty ABC", app.GetRegistryKey(RegistryHive.CurrentUser, key, "TenDN"))
            ' A missing subkey reads as "".
            Assert.Equal("", app.RegReadRegistryWin(RegistryHive.CurrentUser, key & "\Missing", "TenDN"))
            Assert.True(app.RegistryCheck(RegistryHive.CurrentUser, key))
            Assert.False(app.RegistryCheck(RegistryHive.CurrentUser, key & "\Missing"))
            ' The integer 8080 reads back as the string "8080", and a missing value falls back to
            ' the default given.
            app.SaveSetHLM("GarbeVikTests", "Sign", "Port", 8080)
            Assert.Equal("8080", app.GetSetHLM("GarbeVikTests", "Sign", "Port", "1"))
            Assert.Equal("1", app.GetSetHLM("GarbeVikTests", "Sign", "Host", "1"))
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(key, False)
            Registry.LocalMachine.DeleteSubKeyTree("Software\EVTARO\GarbeVikTests", False)
        End Try
        ' The binary value comes back as uppercase hex pairs, each followed by a space, so 92
        ' bytes give 276 characters.
        Dim hex As String = app.RegReadRegistry_Binary(RegistryHive.CurrentUser, WindowMetrics, "CaptionFont")
        Assert.Equal(92 * 3, hex.Length)
        Assert.StartsWith("F4 FF FF FF 00 00 00 00 ", hex)
        Assert.Contains("53 00 65 00 67 00 6F 00 65 00 20 00 55 00 49 00 ", hex)
        ' a missing value gives "" and opens no error dialog
        Dim shown As String = Nothing
        ' A missing binary value gives "" and leaves shown Nothing.
        Assert.Equal("", Failing(Function() app.RegReadRegistry_Binary(RegistryHive.CurrentUser, WindowMetrics, "NoFont"), shown))
        Assert.Null(shown)
    End Sub

    <Fact>
    Public Sub FormTitles_UnicodeAndTcvn3Fonts_ToolTips_FindControl()
        ' Both flags are cleared first so that CheckFont, which reads the desktop caption and
        ' status fonts, must set them again.
        app.glbIsFontUnicode_FormTitle = False
        app.glbIsFontUnicode_ToolTip = False
        app.CheckFont()
        Assert.True(app.glbIsFontUnicode_FormTitle And app.glbIsFontUnicode_ToolTip)
        Dim frm As New Form With {.Name = "frmHoaDon", .Text = "Hóa đơn"}
        app.SetFontTitleForm(frm)
        app.SetTitleFont(frm)
        Assert.Equal("Hóa đơn", frm.Text)
        Dim tip As New ToolTip
        app.SetToolTipFontControl(tip, frm, "Lưu hóa đơn")
        Assert.Equal("Lưu hóa đơn", tip.GetToolTip(frm))

        ' A desktop whose fonts are not Unicode (.VnTime): titles and tooltips are converted to TCVN3.
        Dim metrics As RegistryKey = Registry.CurrentUser.OpenSubKey(WindowMetrics, True)
        Dim saved As Byte() = metrics.GetValue("CaptionFont")
        Dim vnTime As Byte() = saved.Clone()
        Array.Clear(vnTime, 28, 64)
        Text.Encoding.Unicode.GetBytes(".VnTime").CopyTo(vnTime, 28)
        Dim times As Byte() = saved.Clone()
        Array.Clear(times, 28, 64)
        Text.Encoding.Unicode.GetBytes("Times New Roman").CopyTo(times, 28)
        Try
            ' A Times New Roman status font still counts as Unicode for tooltips.
            metrics.SetValue("StatusFont", times)
            app.glbIsFontUnicode_ToolTip = False
            app.CheckFont()
            Assert.True(app.glbIsFontUnicode_ToolTip)
            ' With .VnTime in both values, CheckFont clears both flags. The Finally restores the
            ' desktop before the asserts run.
            metrics.SetValue("CaptionFont", vnTime)
            metrics.SetValue("StatusFont", vnTime)
            app.CheckFont()
        Finally
            metrics.SetValue("CaptionFont", saved)
            metrics.SetValue("StatusFont", saved)
        End Try
        Assert.False(app.glbIsFontUnicode_FormTitle Or app.glbIsFontUnicode_ToolTip)
        frm.Text = "Hóa đơn"
        app.SetFontTitleForm(frm)
        ' The title is converted to its TCVN3 form.
        Assert.Equal("Hãa ®¬n", frm.Text)
        ' A form name seen before gets the title recorded for that name, not its own Text. The new
        ' name frmMsgBox converts its own text.
        Dim again As New Form With {.Name = "frmHoaDon", .Text = "Danh sách"}
        app.SetTitleFont(again)
        Assert.Equal("Hãa ®¬n", again.Text)
        Dim msg As New Form With {.Name = "frmMsgBox", .Text = "Thông báo"}
        app.SetTitleFont(msg)
        Assert.Equal("Th«ng b¸o", msg.Text)
        ' A separate instance keeps its own record per name. SetTitleFont on frmKy stores "Ký số",
        ' which the next frmKy form then receives converted.
        Dim other As New GarbeVik.clsMyAppParent With {.glbIsFontUnicode_FormTitle = False}
        Dim first As New Form With {.Name = "frmKy", .Text = "Ký số"}
        other.SetTitleFont(first)
        Dim second As New Form With {.Name = "frmKy", .Text = "Khác"}
        other.SetFontTitleForm(second)
        Assert.Equal("Ký sè", second.Text)

        ' SetToolTipFont reaches ToolStrip items inside the form and converts their tooltip text.
        ' SetToolTipFontControl now converts as well.
        Dim strip As New ToolStrip
        strip.Items.Add(New ToolStripButton With {.ToolTipText = "Lưu hóa đơn"})
        frm.Controls.Add(strip)
        app.SetToolTipFont(frm)
        Assert.Equal("L­u hãa ®¬n", strip.Items(0).ToolTipText)
        app.SetToolTipFontControl(tip, frm, "Lưu hóa đơn")
        Assert.Equal("L­u hãa ®¬n", tip.GetToolTip(frm))

        ' Trebuchet MS: both flags, titles lose their accents.
        app.glbIsFontUnicode_FormTitle = True
        app.glbIsFontUnicodeTCVN3_FormTitle = True
        msg.Text = "Thông báo"
        app.SetFontTitleForm(msg)
        Assert.Equal("Thong bao", msg.Text)

        ' The text box sits two containers deep, so FindControlInForm must search recursively; an
        ' absent name gives Nothing.
        Dim group As New GroupBox, panel As New Panel, txt As New TextBox With {.Name = "txtMST"}
        group.Controls.Add(txt)
        panel.Controls.Add(group)
        frm.Controls.Add(panel)
        Assert.Same(txt, app.FindControlInForm(frm.Controls, "txtMST"))
        Assert.Null(app.FindControlInForm(frm.Controls, "txtNone"))
    End Sub

    <Fact>
    Public Sub ValueAndDateHelpers()
        ' DBNull becomes "", and other values become their string form.
        Assert.Equal("", app.CheckNullString(DBNull.Value))
        Assert.Equal("12", app.CheckNullString(12))
        ' Only "1" counts as true; "True", "0" and DBNull are all false.
        Assert.True(app.CheckNullBoolean("1"))
        Assert.False(app.CheckNullBoolean("True") Or app.CheckNullBoolean("0") Or app.CheckNullBoolean(DBNull.Value))
        Assert.Equal(12.0, app.CheckNullNumber("12"))
        ' Text that is not a number and DBNull both give 0.
        Assert.Equal(0.0, app.CheckNullNumber("abc") + app.CheckNullNumber(DBNull.Value))
        Assert.Equal("x", app.CheckNullValueSetDefault(Nothing, "x"))
        Assert.Equal("x", app.CheckNullValueSetDefault("", "x"))
        Assert.Equal("abc", app.CheckNullValueSetDefault("abc", "x"))
        Dim shown As String = Nothing
        ' DBNull gets the default like Nothing and "" do, and opens no dialog.
        Assert.Equal("Kho mặc định", Failing(Function() app.CheckNullValueSetDefault(DBNull.Value, "Kho mặc định"), shown))
        Assert.Null(shown)
        ' The time part of the second input is dropped, so both calls give the bare date.
        Assert.Equal(#1/31/2024#, app.StringToDate("31/01/2024", "DD/MM/YYYY"))
        Assert.Equal(#1/31/2024#, app.StringToDate("2024-01-31 13:45:10", MsgDateFormat))
        Assert.Equal(#1/31/2024 1:45:10 PM#, app.StringToDateTimeYYYYMMDDHHMMSS("20240131134510"))
        Assert.Equal("2024-01-31 13:45:10", app.StringDateYYYYMMDDHHMMSSToStringDate("20240131134510"))
        Assert.Equal("2008-12-01", app.StrDateDDMMYYYYToStrDateYYYYMMDD("01/12/2008"))
        ' StringType trims the value and escapes <, & and >.
        Assert.Equal("a&lt;b&amp;c&gt;", app.XMLData(" a<b&c> ", MyDataType.StringType))
        Assert.Equal("125", app.XMLData("125", MyDataType.NumericType))
        ' NumericType0 turns non-numeric text into "". DateType yields CStr of the date in the
        ' current culture, or "" for month 13.
        Assert.Equal("", app.XMLData("abc", MyDataType.NumericType0))
        Assert.Equal(CStr(#1/31/2024#), app.XMLData("2024-01-31", MyDataType.DateType))
        Assert.Equal("", app.XMLData("2024-13-31", MyDataType.DateType))
        Assert.Equal("Hello", app.ConvertBase64StringToString("SGVsbG8="))
        ' Invalid Base64 gives "" and shows an error starting with the method name.
        Assert.Equal("", Failing(Function() app.ConvertBase64StringToString("not base64!"), shown))
        Assert.StartsWith("ConvertBase64StringToString", shown)
    End Sub
End Class
