Imports System.IO
Imports System.Text
Imports Harness
Imports Xunit

Public Class ModuleTests

    ''' <summary>
    ''' Root of the master folders; paths are built by plain concatenation, so the trailing
    ''' backslash is required, e.g. Master &amp; "template" gives C:\DTS-CAD\MASTER\template.
    ''' </summary>
    Const Master As String = "C:\DTS-CAD\MASTER\"
    Const Sysconf As String = "C:\DTS-CAD\bin\config\root\sysconf.ini"
    ''' <summary>
    ''' sysconf.ini is read and written as Shift JIS; reading it with the default UTF-8 would garble
    ''' the Japanese section and key names and make the string comparisons fail.
    ''' </summary>
    Shared ReadOnly SJIS As Encoding = Encoding.GetEncoding("shift_jis")

    ''' <summary>Runs the module as the launcher does and waits for it to end.</summary>
    Private Shared Sub RunToEnd(d As Drive, arg As String)
        ' WaitForExit returns False if the process still runs after 30 seconds, so a module that
        ' hangs fails the test instead of blocking it.
        Assert.True(d.Launch("ExtendedApp", arg).WaitForExit(30000))
    End Sub

    ''' <summary>A file inside a folder that the module copies or moves whole.</summary>
    Private Shared Function Inside(d As Drive, folder As String, name As String) As String
        ' The name is joined with "/" because it may carry a subfolder, as in
        ' "DTS-CAD-VRay/20171120.dat" under folder "C:\".
        Dim p As String = d.Entry(folder) + "/" + name
        ' A missing file gives Nothing, so callers can assert absence with Assert.Equal, as the
        ' hot-fix theory does when the server lacks the zip.
        Return If(File.Exists(p), File.ReadAllText(p), Nothing)
    End Function

    ''' <summary>Test data: what the chip reader wrote at the launcher's start.</summary>
    Private Shared Sub Chip(d As Drive, Optional customise As String = "00")
        ' Chip ID DTS-0001 with licence 1; the customise code defaults to "00", which the SSC
        ' theory expects to produce no key.
        d.Write("C:\DTS-CAD\bin\config\ChipData.ini", "[ChipData]" & vbLf & "チップID=DTS-0001" & vbLf & "ライセンス=1" & vbLf & "カスタマイズ=" & customise & vbLf)
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub RefusesWithoutInstallOrArgument(installed As Boolean)
        Using d As New Drive()
            ' The not-installed case removes the install folder but passes a valid argument, while
            ' the installed case passes an empty argument; both must end in the error dialog.
            If Not installed Then Directory.Delete(d.Entry("C:\DTS-CAD"))
            Dim p = d.Launch("ExtendedApp", If(installed, "", "ZRSOUT"))
            d.Window("エラー")
            d.Click("OK")
            Assert.True(p.WaitForExit(20000))
            ' Neither case may request anything from the server or touch the masters, so 建物def
            ' must still exist afterwards.
            Assert.DoesNotContain("ping.dat", d.ServerLog)
            Assert.True(d.Exists(Master & "建物def"))
        End Using
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub Eoglanz3850SetsUpSysconfAndAppliesTheVRayHotFix(served As Boolean)
        Using d As New Drive()
            ' Taking the zip off the server stands for a server that does not offer the hot fix;
            ' the run must still finish and log no exception.
            If Not served Then d.DeleteServer("ALL/HOTFIX/DTS-CAD-VRay.zip")
            RunToEnd(d, "eoglanz3850")
            Dim conf As String = File.ReadAllText(d.Entry(Sysconf), SJIS)
            Assert.Equal("[表示]" & vbLf & "マスターバー表示形式=0" & vbLf & "マスターバー階層表示=32767" & vbLf & "[その他]" & vbLf & "拡張スナップモードを使用する=0" & vbLf & "識別データ=16-0001" & vbLf, conf)
            Assert.Equal(If(served, "20171120", Nothing), Inside(d, "C:\", "DTS-CAD-VRay/20171120.dat"))
            ' a hot fix the server does not give is left for the next update: nothing escapes the module's start
            Assert.DoesNotContain("Exception", File.ReadAllText(Path.Combine(d.Folder, "ExtendedApp.log")))
        End Using
    End Sub

    <Fact>
    Public Sub Eoglanz3850TurnsOffSnapModeAndRenumbersForVersion17()
        Using d As New Drive()
            ' Snap mode starts at 1, version.dat says 17 and the hot-fix marker file already
            ' exists; the module must reset snap mode, change the 16 prefix to 17 and request no
            ' hot fix.
            File.WriteAllText(d.Entry(Sysconf), "[その他]" & vbLf & "拡張スナップモードを使用する=1" & vbLf & "識別データ=16-0001" & vbLf, SJIS)
            d.Write("C:\DTS-CAD\INTGR\Update\version.dat", "17")
            d.Write("C:\DTS-CAD-VRay\20171120.dat", "")
            RunToEnd(d, "eoglanz3850")
            Assert.Equal("[その他]" & vbLf & "拡張スナップモードを使用する=0" & vbLf & "識別データ=17-0001" & vbLf, File.ReadAllText(d.Entry(Sysconf), SJIS))
            Assert.DoesNotContain("HOTFIX", d.ServerLog)
        End Using
    End Sub

    <Fact>
    Public Sub Eoglanz3851EndsAtOnce()
        Using d As New Drive()
            ' Snapshot taken before the run so the comparison proves eoglanz3851 leaves
            ' sysconf.ini unchanged.
            Dim before As String = File.ReadAllText(d.Entry(Sysconf), SJIS)
            RunToEnd(d, "eoglanz3851")
            Assert.Equal(before, File.ReadAllText(d.Entry(Sysconf), SJIS))
            Assert.DoesNotContain("HOTFIX", d.ServerLog)
        End Using
    End Sub

    <Fact>
    Public Sub ZrsinWithoutBrandsSetsUpTheEmptySet()
        Using d As New Drive()
            Chip(d)
            Dim p = d.Launch("ExtendedApp", "ZRSIN")
            ' When the chip gets no brands, the window lists every brand marked ×; the files are
            ' checked while it is open, before OK is clicked.
            d.Window("ZETA STYLE  ×")
            Assert.True(d.Shows("RHO HOUSING  ×"))
            Assert.True(d.Shows("SIGMA RESIDENCE  ×"))
            ' The current masters are moved to the _bk folders and the "n" set put in their place.
            Assert.Equal("current" & vbLf, Inside(d, Master & "建物def_bk", "def.txt"))
            Assert.Equal("current" & vbLf, Inside(d, Master & "template_bk", "template.txt"))
            Assert.Equal("n" & vbLf, Inside(d, Master & "建物def", "def.txt"))
            Assert.Equal("n" & vbLf, Inside(d, Master & "template", "template.txt"))
            Assert.Equal("n" & vbLf, d.Read("C:\DTS-CAD\プラン検索\プラン検索ツリー.ini"))
            For Each g In {"部材_ｶｽﾀﾏｲｽﾞ", "ｺｰﾃﾞｨﾈｰﾄ_ｶｽﾀﾏｲｽﾞ", "素材_ｶｽﾀﾏｲｽﾞ"}
                ' group.lst may start with a byte order mark, so U+FEFF is trimmed before
                ' comparing; the empty set holds only the [LIST] header.
                Assert.Equal("[LIST]", d.Read(Master & g & "\group.lst").Trim(ChrW(&HFEFF)))
            Next
            d.Click("OK")
            Assert.True(p.WaitForExit(20000))
        End Using
    End Sub

    <Theory>
    <InlineData("○,○,○", "zrs", "0001=ZETA STYLE|0002=RHO HOUSING|0003=SIGMA RESIDENCE", False)>
    <InlineData("○,×,○", "zs", "0001=ZETA STYLE|0002=SIGMA RESIDENCE", False)>
    <InlineData("○,○,×", "zr", "0001=ZETA STYLE|0002=RHO HOUSING", False)>
    <InlineData("×,○,○", "rs", "0001=RHO HOUSING|0002=SIGMA RESIDENCE", False)>
    <InlineData("○,×,×", "z", "0001=ZETA STYLE", False)>
    <InlineData("×,○,×", "r", "0001=RHO HOUSING", False)>
    <InlineData("×,×,○", "s", "0001=SIGMA RESIDENCE", False)>
    <InlineData("×,×,×", "zrs", "0001=ZETA STYLE|0002=RHO HOUSING|0003=SIGMA RESIDENCE", True)>
    Public Sub ZrsinPicksTheBrandSetOfTheChip(marks As String, suffix As String, groups As String, folex As Boolean)
        Using d As New Drive()
            Chip(d)
            ' One line per chip ID with three marks in brand order; the DTS-0002 line must be
            ' skipped. Granted brands pick the suffix and are renumbered, e.g. "○,×,○" gives zs
            ' with 0001 and 0002.
            File.WriteAllText(Path.Combine(d.Server, "ALL/ZRS/chiplistZRS.wihk"), "DTS-0002,○,○,○" & vbLf & "DTS-0001," & marks & vbLf, SJIS)
            ' With all marks × and FOLEX present, the full zrs set is still installed.
            If folex Then d.Write("C:\FOLEX\bin\FOLEX.exe", "")
            d.Launch("ExtendedApp", "ZRSIN")
            d.Window("OK")
            Assert.Equal(suffix & vbLf, Inside(d, Master & "建物def", "def.txt"))
            Assert.Equal(suffix & vbLf, Inside(d, Master & "template", "template.txt"))
            Assert.Equal(suffix & vbLf, d.Read("C:\DTS-CAD\プラン検索\プラン検索ツリー.ini"))
            ' InlineData uses | as the line separator; it is turned into vbLf to build the
            ' expected file.
            Assert.Equal("[LIST]" & vbLf & groups.Replace("|", vbLf), d.Read(Master & "素材_ｶｽﾀﾏｲｽﾞ\group.lst").Trim(ChrW(&HFEFF)))
        End Using
    End Sub

    <Fact>
    Public Sub ZrsoutRemovesTheSessionMasters()
        Using d As New Drive()
            RunToEnd(d, "ZRSOUT")
            ' ZRSOUT deletes the session copies but keeps the _n set.
            Assert.False(d.Exists(Master & "建物def"))
            Assert.False(d.Exists(Master & "template"))
            Assert.True(d.Exists(Master & "建物def_n"))
        End Using
    End Sub

    <Theory>
    <InlineData(True, "EOG")>
    <InlineData(False, Nothing)>
    Public Sub BlcFetchesTheKeyOnlyBesideFolex(folex As Boolean, key As String)
        Using d As New Drive()
            ' Only the FOLEX folder differs: with it cryptkey.dat must hold EOG, without it no key
            ' is expected.
            If folex Then Directory.CreateDirectory(d.Entry("C:\FOLEX"))
            RunToEnd(d, "BLC")
            Assert.Equal(key, d.Read(Master & "cryptkey.dat"))
        End Using
    End Sub

    <Theory>
    <InlineData("21", "EOG")>
    <InlineData("22", "EOG")>
    <InlineData("34", "SSC")>
    <InlineData("00", Nothing)>
    Public Sub SscFetchesTheKeyOfTheCustomiseCode(customise As String, key As String)
        Using d As New Drive()
            ' Customise codes 21 and 22 must yield EOG, 34 yields SSC, and 00 yields no key.
            Chip(d, customise)
            RunToEnd(d, "SSC")
            Assert.Equal(key, d.Read(Master & "cryptkey.dat"))
        End Using
    End Sub

End Class
