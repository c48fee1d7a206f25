Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Win32
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' Form1 works as a start-up dispatcher rather than an interactive window. Load finds the system
''' drive, reads the argument, picks an update server, runs at most one action method and then ends
''' the process with End. For that reason the form's own controls (the grid and the rich text boxes)
''' serve only as scratch buffers for parsing files.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Holds the single drive letter, E, D or C, that Load finds. Every path in the class is built
    ''' as DRV + ":\...", so it must be set before any action method runs.
    ''' </summary>
    Dim DRV As String = ""
    ''' <summary>
    ''' Holds the last command-line argument. Load compares it exactly, case included, against fixed
    ''' tokens to choose the action.
    ''' </summary>
    Dim CMDX As String = ""
    ''' <summary>
    ''' Base address chosen from SVR0 or SVR1. Relative parts such as "ALL/ping.dat" are appended
    ''' with no separator, so each configured value has to end with one.
    ''' </summary>
    Dim UPDPATH As String = ""

    '2018_1_18 Update SVR BEGIN
    Dim SVR0 As String = System.Configuration.ConfigurationManager.AppSettings("SVR0")
    ''' <summary>
    ''' Both server settings are read from the application configuration when the form instance is
    ''' constructed, which is before Load runs.
    ''' </summary>
    Dim SVR1 As String = System.Configuration.ConfigurationManager.AppSettings("SVR1")
    '2018_1_18 Update SVR END
    Dim ZRSgrouplist As String = ""
    ''' <summary>
    ''' Display names used to build the "000n=" lines of group.lst in MethodZRSIN.
    ''' </summary>
    Dim nameZ As String = "ZETA STYLE"
    Dim nameR As String = "RHO HOUSING"
    Dim nameS As String = "SIGMA RESIDENCE"
    ''' <summary>
    ''' Stays "1" until a chip-list row matches the chip ID in MethodZRSIN. Each matching branch
    ''' sets it to "0", and a value still at "1" after the loop triggers the fallback "_n" set.
    ''' </summary>
    Dim ZRS_Nothing As String = "1"

    ''' <summary>
    ''' Runs once at start-up and decides everything. No path returns to a shown form, because the
    ''' action methods either call End themselves or come back here to the final End.
    ''' </summary>
    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Limits the protocols for every download this process makes to TLS 1.1 and 1.2.
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls12

        'Driveシステムデスク確認
        If Directory.Exists("E:\DTS-CAD") = True Then
            ' Drives are tried in the order E, D, C and the first existing folder wins. For
            ' example, if both D:\DTS-CAD and C:\DTS-CAD exist, DRV becomes "D".
            DRV = "E"
        Else
            If Directory.Exists("D:\DTS-CAD") = True Then
                DRV = "D"
            Else
                If Directory.Exists("C:\DTS-CAD") = True Then
                    DRV = "C"
                Else
                    ' With no system folder on any of the three drives the process stops here.
                    ' That is why later code only branches on E, D and C.
                    MessageBox.Show("Walk in home システム構成フォルダが存在しません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
            End If
        End If

        'パラメータ取得
        For Each arg As String In My.Application.CommandLineArgs
            ' Each argument overwrites the previous one, so only the last counts. For example, the
            ' arguments "x ZRSIN" give CMDX = "ZRSIN".
            CMDX = arg
        Next

        '2017_5_26 EDIT (単独での起動は出来ない) BEGIN
        If CMDX = "" Then
            ' A launch with no arguments stops before any server is contacted.
            MessageBox.Show("本システムは単独での起動は出来ません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
        End If
        '2017_5_26 EDIT (単独での起動は出来ない) END

        '2018_1_18 Update SVR BEGIN
        Dim rndx As New System.Random
        ' Next(2) returns 0 or 1, so the two branches below cover every outcome and each server is
        ' chosen about half the time.
        Dim iflx As Integer = rndx.Next(2)

        If iflx = 0 Then
            UPDPATH = SVR0
        ElseIf iflx = 1 Then
            UPDPATH = SVR1
        End If

        ' Reachability probe: download a small file with a 3-second timeout, then delete it. Any
        ' failure is swallowed, so an unreachable server neither stops start-up nor changes
        ' UPDPATH; the action methods simply fail later on their own downloads.
        Try

            Dim request As New Devices.Network
            request.DownloadFile(UPDPATH + "ALL/ping.dat", DRV + ":\DTS-CAD\INTGR\ping.dat", "", "", False, 3000, True, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
            System.IO.File.Delete(DRV + ":\DTS-CAD\INTGR\ping.dat")

        Catch ex As Exception
        End Try
        '2018_1_18 Update SVR END

        'First update processing（DB&WiP）
        If CMDX = "eoglanz3850" Then
            ' Each token is compared exactly, so at most one branch runs. A value that matches
            ' none of them falls through to End with no work done.
            Call MethodUPDBEF()
        End If

        'Additional update processing（WiP）
        If CMDX = "eoglanz3851" Then
            Call MethodUPDAFT()
        End If

        'ZRS-in processing
        If CMDX = "ZRSIN" Then
            Call MethodZRSIN()
        End If

        'ZRS-out processing
        If CMDX = "ZRSOUT" Then
            Call MethodZRSOUT()
        End If

        'BLC processing
        If CMDX = "BLC" Then
            Call MethodBLC()
        End If

        'SSC processing
        If CMDX = "SSC" Then
            Call MethodSSC()
        End If

        'システム終了
        End

    End Sub

    '===================================================================================================
    '===================================================================================================
    'First update processing（DB&WiP）
    '===================================================================================================
    '===================================================================================================
    Public Sub MethodUPDBEF()

        'カレントユーザーの取得
        Dim USERC As String
        ' The login name picks the per-user configuration folder, so only the current user's
        ' sysconf.ini is changed.
        USERC = Environment.UserName

        'sysconf.iniの更新処理（スナップモード）
        '([その他]に設定項目を追加）
        Dim SYSCNI As String
        SYSCNI = DRV + ":\DTS-CAD\bin\config\" + USERC + "\sysconf.ini"

        Dim VERSIONI As String
        VERSIONI = DRV + ":\DTS-CAD\INTGR\Update\version.dat"

        ' The whole settings block is skipped when sysconf.ini is missing. When it exists,
        ' version.dat is read with no Try around it, so that file must exist too.
        If File.Exists(SYSCNI) = True Then

            Dim srConfig As System.IO.StreamReader
            Dim strConfig As String

            ' The file is read as Shift_JIS and written back with the same encoding below, so
            ' untouched text survives the round trip.
            srConfig = New IO.StreamReader(SYSCNI, System.Text.Encoding.GetEncoding("shift_jis"))
            strConfig = srConfig.ReadToEnd()
            srConfig.Close()

            Dim srVersion As System.IO.StreamReader
            Dim strVersion As String

            srVersion = New IO.StreamReader(VERSIONI, System.Text.Encoding.GetEncoding("shift_jis"))
            strVersion = srVersion.ReadToEnd()
            srVersion.Close()

            'スナップ機能設定
            If strConfig.Contains("拡張スナップモードを使用する") Then
                ' If the key is present, only an "=1" value is switched to "=0", and an existing
                ' "=0" makes this a no-op. If the key is absent, it is inserted directly after the
                ' "[その他]" header; when that header is also missing, nothing changes.
                strConfig = strConfig.Replace("拡張スナップモードを使用する=1", "拡張スナップモードを使用する=0")
            Else
                strConfig = strConfig.Replace("[その他]", "[その他]" & Environment.NewLine & "拡張スナップモードを使用する=0")
            End If

            If strConfig.Contains("マスターバー表示形式=") Then
                ' GetBetweenStrings leaves its result in the strim field, and that field is what
                ' is tested here. For example, "マスターバー表示形式=2" followed by CRLF sets strim to "2",
                ' and the line is rewritten to "=0". On a last line with no newline, the search
                ' for the newline fails inside the helper, but strim still holds "2", so the
                ' rewrite works anyway.
                Call GetBetweenStrings("マスターバー表示形式=", Environment.NewLine, strConfig)
                If strim <> "0" Then
                    strConfig = strConfig.Replace("マスターバー表示形式=" & strim, "マスターバー表示形式=0")
                End If
            End If

            If strConfig.Contains("マスターバー階層表示=") Then
                Call GetBetweenStrings("マスターバー階層表示=", Environment.NewLine, strConfig)
                ' Same pattern as above: any value other than 32767 is replaced by 32767, using
                ' strim as just set by the helper.
                If strim <> "32767" Then
                    strConfig = strConfig.Replace("マスターバー階層表示=" & strim, "マスターバー階層表示=32767")
                End If
            End If

            'CADバージョンアップに伴う整理番号整備()
            If strConfig.Contains("識別データ=16-") Then
                ' The entire content of version.dat is compared, so "17" matches but "17" followed
                ' by a newline does not. Only the "16-" prefix is renumbered; the rest of the
                ' identifier is kept.
                If strVersion = "17" Then
                    strConfig = strConfig.Replace("識別データ=16-", "識別データ=17-")
                End If
            End If

            'sysconfの保存
            Dim swConfig As System.IO.StreamWriter = New System.IO.StreamWriter(SYSCNI, False, System.Text.Encoding.GetEncoding("shift_jis"))
            swConfig.Write(strConfig)
            swConfig.Close()

        End If


        Dim DRVVR As String = ""
        ' Candidate install folders are checked in the same E, D, C order as the system drive, but
        ' independently, so this folder can sit on a different drive from DRV.
        Dim DRVEVR As String = "E:\DTS-CAD-VRay"
        Dim DRVDVR As String = "D:\DTS-CAD-VRay"
        Dim DRVCVR As String = "C:\DTS-CAD-VRay"
        '2019_10_11 ADD BEGIN
        If Directory.Exists(DRVEVR) = True Then
            DRVVR = "E"
        ElseIf Directory.Exists(DRVDVR) = True Then
            DRVVR = "D"
        ElseIf Directory.Exists(DRVCVR) = True Then
            DRVVR = "C"
        End If

        If DRVVR <> "" Then
            ' The marker file's presence means the hotfix is already in place. While it is absent,
            ' every run downloads the archive (60-second timeout) into the system folder's Update
            ' directory and extracts it at the root of the found drive, so entries in the archive
            ' must carry their own top-level folder.
            If File.Exists(DRVVR + ":\DTS-CAD-VRay\20171120.dat") = False Then
                Try
                    My.Computer.Network.DownloadFile(UPDPATH + "ALL/HOTFIX/DTS-CAD-VRay.zip", DRV + ":\DTS-CAD\INTGR\Update\DTS-CAD-VRay.zip", "", "", False, 60000, True, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                    ' FastZip extracts the whole archive in one call, with an empty password.
                    Dim fz1 As New FastZip

                    Dim ezipfileName As String = DRV + ":\DTS-CAD\INTGR\Update\DTS-CAD-VRay.zip"
                    Dim edirName As String = DRVVR + ":\"
                    Dim epassWord As String = ""

                    'zip展開
                    fz1.ExtractZip(ezipfileName, edirName, epassWord)
                Catch ex As Exception
                    'インターネットに接続してない場合（次回の更新で再度適用する）
                End Try
            End If
        End If
        '2019_10_11 ADD END

        End

    End Sub

    '===================================================================================================
    '===================================================================================================
    'Aditional update processing（WiP）
    '===================================================================================================
    '===================================================================================================
    Public Sub MethodUPDAFT()
        End
    End Sub

    '===================================================================================================
    '===================================================================================================
    'ZRS-in processing
    '===================================================================================================
    '===================================================================================================

    Public Sub MethodZRSIN()

        ' One Try covers the whole method. Any failure, including a missing source folder or a
        ' short ChipData.ini, shows the message and ends the process, possibly after the live
        ' folders have already been renamed.
        Try

            ' The result form is created first so every branch can set its three labels. It is
            ' shown only after the group.lst files are written.
            Dim nextForm As New Form2
            nextForm.Owner = Me

            'ZRSフォルダが存在しない場合は作成する
            Dim zrsFolderPath As String = DRV + ":\DTS-CAD\INTGR\Config\ZRS\"

            ' The configuration folder is created before any download, so the chip-list download
            ' below has a destination directory.
            If Directory.Exists(zrsFolderPath) = False Then
                Directory.CreateDirectory(zrsFolderPath)
            End If

            '以下の処理は '建物def' フォルダの存在を確認してリネームする
            Dim ZRSMASTER As String = DRV + ":\DTS-CAD\MASTER\建物def"
            ' Moving the live folder away, with overwrite set to True so an older _bk is replaced,
            ' leaves no live folder. The CopyDirectory in the chosen branch then rebuilds it from
            ' exactly one variant.
            If Directory.Exists(ZRSMASTER) = True Then
                '建物defをリネーム
                My.Computer.FileSystem.MoveDirectory(ZRSMASTER, DRV + ":\DTS-CAD\MASTER\建物def_bk", True)
            End If

            'ZRS_template
            Dim ZRSMASTERTE As String = DRV + ":\DTS-CAD\MASTER\template"
            ' The template folder is backed up and cleared in the same way as the
            ' building-definition folder, for the same reason.
            If Directory.Exists(ZRSMASTERTE) = True Then
                'templateをリネーム
                My.Computer.FileSystem.MoveDirectory(ZRSMASTERTE, DRV + ":\DTS-CAD\MASTER\template_bk", True)
            End If

            'FOLEXの有無の確認
            Dim FOLEXFILE As String = "C:\FOLEX\bin\FOLEX.exe"

            ' This path is fixed to drive C, not DRV. When the executable exists, the full
            ' three-name variant is applied without consulting the chip list at all.
            If File.Exists(FOLEXFILE) = True Then
                '*******************************************************************************
                'FOLEXの場合【基本パターン】
                '*******************************************************************************

                'grouplist情報設定
                ZRSgrouplist = "[LIST]" + Environment.NewLine + "0001=" + nameZ + Environment.NewLine + "0002=" + nameR + Environment.NewLine + "0003=" + nameS

                '建物def
                My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\建物def_zrs", DRV + ":\DTS-CAD\MASTER\建物def", True) 'zrs

                'template
                My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\template_zrs", DRV + ":\DTS-CAD\MASTER\template", True) 'zrs

                nextForm.Label3.Text = "ZETA STYLE  ○"
                nextForm.Label4.Text = "RHO HOUSING  ○"
                nextForm.Label5.Text = "SIGMA RESIDENCE  ○"

                'プラン検索ツリーの切り替え処理
                If DRV = "E" Then
                    ' Each drive letter has its own prebuilt tree file, copied over the live one.
                    ' Only E, D and C can occur because Load ends otherwise.
                    My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_e_zrs.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                ElseIf DRV = "D" Then
                    My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_d_zrs.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                ElseIf DRV = "C" Then
                    My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_c_zrs.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                End If

            Else

                ' Without a network the download is skipped, but a chip list saved by an earlier
                ' run is still used below.
                If System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() Then

                    '以下はネットワーク上のチップリストZRSをZRSconfigコピーする処理
                    '----------------------------------------------------------------------------------------------------------------------------
                    'ZRSチップリスト
                    '----------------------------------------------------------------------------------------------------------------------------
                    'ネットワークからのダウンロード
                    Try
                        ' Overwrites any earlier list, with a 60-second timeout. A failure leaves
                        ' the old file, or no file, in place.
                        My.Computer.Network.DownloadFile(UPDPATH + "ALL/ZRS/chiplistZRS.wihk", DRV + ":\DTS-CAD\INTGR\Config\ZRS\chiplistZRS.wihk", "", "", False, 60000, True, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                    Catch ex As Exception
                        'インターネットに接続してない場合
                    End Try

                End If

                'データグリッドビューへの表示
                Dim CHPLI02 As String

                ' This same path is read into the grid here and also tested in the condition
                ' further down.
                CHPLI02 = DRV + ":\DTS-CAD\INTGR\Config\ZRS\chiplistZRS.wihk"

                ' The grid is cleared first and then filled with one row per comma-separated line.
                ' The match loop below expects column 0 to hold the chip ID and columns 1, 2 and 3
                ' to hold "○" marks for the Z, R and S names.
                If File.Exists(CHPLI02) = True Then
                    Dim psr02 As New FileIO.TextFieldParser(CHPLI02, System.Text.Encoding.GetEncoding("Shift_JIS"))
                    psr02.TextFieldType = FieldType.Delimited
                    psr02.SetDelimiters(",")
                    DataGridView1.Rows.Clear()

                    While psr02.EndOfData = False
                        Dim s02 As String()
                        s02 = psr02.ReadFields
                        DataGridView1.Rows.Add(s02)
                    End While
                    psr02.Dispose()
                End If

                'チップID識別
                Dim CHPL02 As String

                ' When either this file or the chip list is missing, the else branch applies the
                ' empty "_n" variant.
                CHPL02 = DRV + ":\DTS-CAD\bin\config\ChipData.ini"

                If File.Exists(CHPL02) = True AndAlso File.Exists(CHPLI02) = True Then

                    Dim sm02 As System.IO.StreamReader

                    RichTextBox5.Clear()
                    ' This file is read with the system default ANSI code page, not the explicit
                    ' Shift_JIS used for sysconf.ini.
                    sm02 = New IO.StreamReader(DRV + ":\DTS-CAD\bin\config\ChipData.ini", System.Text.Encoding.Default)

                    ' The capacity taken from the file's byte length is only a starting size; the
                    ' builder grows if it needs to.
                    Dim sb02 As New Text.StringBuilder(CInt(New System.IO.FileInfo(DRV + ":\DTS-CAD\bin\config\ChipData.ini").Length))

                    ' Lines are rejoined with CRLF so that RichTextBox5.Lines splits them again.
                    ' Lines(1), the second line, is expected to read "チップID=<id>".
                    While sm02.Peek() <> -1
                        sb02.Append(sm02.ReadLine() + Chr(13) + Chr(10))
                    End While
                    sm02.Close()
                    RichTextBox5.Text = sb02.ToString

                    'タイトルテンプレート切り替え処理
                    Dim t02 As Integer
                    ' The loop does not stop at a match. Every matching row reapplies its variant,
                    ' so when a chip ID appears on several rows, the last matching row decides the
                    ' result.
                    For t02 = 0 To DataGridView1.RowCount - 1
                        ' A cell value of "123" matches the line "チップID=123" exactly. The branches
                        ' go from most to fewest marks, Z R S, Z S, Z R, R S, Z, R, S, because
                        ' ElseIf takes the first true test. For example, a row marked in columns 1
                        ' and 3 but not 2 fails this test and takes the Z S branch.
                        If "チップID=" & DataGridView1.Item(0, t02).Value = RichTextBox5.Lines(1) AndAlso DataGridView1.Item(1, t02).Value = "○" AndAlso DataGridView1.Item(2, t02).Value = "○" AndAlso DataGridView1.Item(3, t02).Value = "○" Then
                            'zrs
                            'タイトルテンプレートのZRS用切り替え処理

                            'grouplist情報設定
                            ZRSgrouplist = "[LIST]" + Environment.NewLine + "0001=" + nameZ + Environment.NewLine + "0002=" + nameR + Environment.NewLine + "0003=" + nameS

                            '建物def
                            My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\建物def_zrs", DRV + ":\DTS-CAD\MASTER\建物def", True) 'zrs

                            'template
                            My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\template_zrs", DRV + ":\DTS-CAD\MASTER\template", True) 'zrs

                            nextForm.Label3.Text = "ZETA STYLE  ○"
                            nextForm.Label4.Text = "RHO HOUSING  ○"
                            nextForm.Label5.Text = "SIGMA RESIDENCE  ○"

                            'プラン検索ツリーの切り替え処理
                            If DRV = "E" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_e_zrs.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            ElseIf DRV = "D" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_d_zrs.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            ElseIf DRV = "C" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_c_zrs.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            End If

                            ' Marks that a variant was applied, so the fallback after the loop is
                            ' skipped.
                            ZRS_Nothing = "0"

                        ElseIf "チップID=" & DataGridView1.Item(0, t02).Value = RichTextBox5.Lines(1) AndAlso DataGridView1.Item(1, t02).Value = "○" AndAlso DataGridView1.Item(3, t02).Value = "○" Then
                            'zs
                            'タイトルテンプレートのzs用切り替え処理

                            'grouplist情報設定
                            ZRSgrouplist = "[LIST]" + Environment.NewLine + "0001=" + nameZ + Environment.NewLine + "0002=" + nameS

                            '建物def
                            My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\建物def_zs", DRV + ":\DTS-CAD\MASTER\建物def", True)

                            'template
                            My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\template_zs", DRV + ":\DTS-CAD\MASTER\template", True)

                            nextForm.Label3.Text = "ZETA STYLE  ○"
                            nextForm.Label4.Text = "RHO HOUSING  ×"
                            nextForm.Label5.Text = "SIGMA RESIDENCE  ○"

                            'プラン検索ツリーの切り替え処理
                            If DRV = "E" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_e_zs.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            ElseIf DRV = "D" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_d_zs.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            ElseIf DRV = "C" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_c_zs.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            End If

                            ZRS_Nothing = "0"

                        ElseIf "チップID=" & DataGridView1.Item(0, t02).Value = RichTextBox5.Lines(1) AndAlso DataGridView1.Item(1, t02).Value = "○" AndAlso DataGridView1.Item(2, t02).Value = "○" Then
                            'zr
                            'タイトルテンプレートのzr用切り替え処理

                            'grouplist情報設定
                            ZRSgrouplist = "[LIST]" + Environment.NewLine + "0001=" + nameZ + Environment.NewLine + "0002=" + nameR

                            '建物def
                            My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\建物def_zr", DRV + ":\DTS-CAD\MASTER\建物def", True)

                            'template
                            My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\template_zr", DRV + ":\DTS-CAD\MASTER\template", True)

                            nextForm.Label3.Text = "ZETA STYLE  ○"
                            nextForm.Label4.Text = "RHO HOUSING  ○"
                            nextForm.Label5.Text = "SIGMA RESIDENCE  ×"

                            'プラン検索ツリーの切り替え処理
                            If DRV = "E" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_e_zr.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            ElseIf DRV = "D" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_d_zr.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            ElseIf DRV = "C" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_c_zr.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            End If

                            ZRS_Nothing = "0"

                        ElseIf "チップID=" & DataGridView1.Item(0, t02).Value = RichTextBox5.Lines(1) AndAlso DataGridView1.Item(2, t02).Value = "○" AndAlso DataGridView1.Item(3, t02).Value = "○" Then
                            'rs
                            'タイトルテンプレートのrs用切り替え処理

                            'grouplist情報設定
                            ZRSgrouplist = "[LIST]" + Environment.NewLine + "0001=" + nameR + Environment.NewLine + "0002=" + nameS

                            '建物def
                            My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\建物def_rs", DRV + ":\DTS-CAD\MASTER\建物def", True)

                            'template
                            My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\template_rs", DRV + ":\DTS-CAD\MASTER\template", True)

                            nextForm.Label3.Text = "ZETA STYLE  ×"
                            nextForm.Label4.Text = "RHO HOUSING  ○"
                            nextForm.Label5.Text = "SIGMA RESIDENCE  ○"

                            'プラン検索ツリーの切り替え処理
                            If DRV = "E" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_e_rs.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            ElseIf DRV = "D" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_d_rs.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            ElseIf DRV = "C" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_c_rs.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            End If

                            ZRS_Nothing = "0"

                        ElseIf "チップID=" & DataGridView1.Item(0, t02).Value = RichTextBox5.Lines(1) AndAlso DataGridView1.Item(1, t02).Value = "○" Then
                            'z
                            'タイトルテンプレートのz用の切り替え処理

                            'grouplist情報設定
                            ZRSgrouplist = "[LIST]" + Environment.NewLine + "0001=" + nameZ

                            '建物def
                            My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\建物def_z", DRV + ":\DTS-CAD\MASTER\建物def", True)

                            'template
                            My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\template_z", DRV + ":\DTS-CAD\MASTER\template", True)

                            nextForm.Label3.Text = "ZETA STYLE  ○"
                            nextForm.Label4.Text = "RHO HOUSING  ×"
                            nextForm.Label5.Text = "SIGMA RESIDENCE  ×"

                            'プラン検索ツリーの切り替え処理
                            If DRV = "E" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_e_z.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            ElseIf DRV = "D" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_d_z.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            ElseIf DRV = "C" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_c_z.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            End If

                            ZRS_Nothing = "0"

                        ElseIf "チップID=" & DataGridView1.Item(0, t02).Value = RichTextBox5.Lines(1) AndAlso DataGridView1.Item(2, t02).Value = "○" Then
                            'r
                            'タイトルテンプレートのr用の切り替え処理

                            'grouplist情報設定
                            ZRSgrouplist = "[LIST]" + Environment.NewLine + "0001=" + nameR

                            '建物def
                            My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\建物def_r", DRV + ":\DTS-CAD\MASTER\建物def", True)

                            'template
                            My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\template_r", DRV + ":\DTS-CAD\MASTER\template", True)

                            nextForm.Label3.Text = "ZETA STYLE  ×"
                            nextForm.Label4.Text = "RHO HOUSING  ○"
                            nextForm.Label5.Text = "SIGMA RESIDENCE  ×"

                            'プラン検索ツリーの切り替え処理
                            If DRV = "E" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_e_r.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            ElseIf DRV = "D" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_d_r.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            ElseIf DRV = "C" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_c_r.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            End If

                            ZRS_Nothing = "0"

                        ElseIf "チップID=" & DataGridView1.Item(0, t02).Value = RichTextBox5.Lines(1) AndAlso DataGridView1.Item(3, t02).Value = "○" Then
                            's
                            'タイトルテンプレートのs用の切り替え処理

                            'grouplist情報設定
                            ZRSgrouplist = "[LIST]" + Environment.NewLine + "0001=" + nameS

                            '建物def
                            My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\建物def_s", DRV + ":\DTS-CAD\MASTER\建物def", True)

                            'template
                            My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\template_s", DRV + ":\DTS-CAD\MASTER\template", True)

                            nextForm.Label3.Text = "ZETA STYLE  ×"
                            nextForm.Label4.Text = "RHO HOUSING  ×"
                            nextForm.Label5.Text = "SIGMA RESIDENCE  ○"

                            'プラン検索ツリーの切り替え処理
                            If DRV = "E" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_e_s.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            ElseIf DRV = "D" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_d_s.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            ElseIf DRV = "C" Then
                                My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_c_s.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                            End If

                            ZRS_Nothing = "0"
                        End If

                    Next

                    ' No row matched the chip ID, so the same empty set used when the files are
                    ' missing is applied: a bare "[LIST]" header, the "_n" folders, and three ×
                    ' labels.
                    If ZRS_Nothing = "1" Then

                        'grouplist情報設定
                        ZRSgrouplist = "[LIST]"

                        '建物def
                        My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\建物def_n", DRV + ":\DTS-CAD\MASTER\建物def", True)

                        'template
                        My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\template_n", DRV + ":\DTS-CAD\MASTER\template", True)

                        nextForm.Label3.Text = "ZETA STYLE  ×"
                        nextForm.Label4.Text = "RHO HOUSING  ×"
                        nextForm.Label5.Text = "SIGMA RESIDENCE  ×"

                        'プラン検索ツリーの切り替え処理
                        If DRV = "E" Then
                            My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_e_n.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                        ElseIf DRV = "D" Then
                            My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_d_n.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                        ElseIf DRV = "C" Then
                            My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_c_n.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                        End If

                    End If

                Else

                    'grouplist情報設定
                    ZRSgrouplist = "[LIST]"

                    '建物def
                    My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\建物def_n", DRV + ":\DTS-CAD\MASTER\建物def", True)

                    'template
                    My.Computer.FileSystem.CopyDirectory(DRV + ":\DTS-CAD\MASTER\template_n", DRV + ":\DTS-CAD\MASTER\template", True)

                    nextForm.Label3.Text = "ZETA STYLE  ×"
                    nextForm.Label4.Text = "RHO HOUSING  ×"
                    nextForm.Label5.Text = "SIGMA RESIDENCE  ×"

                    'プラン検索ツリーの切り替え処理
                    If DRV = "E" Then
                        My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_e_n.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                    ElseIf DRV = "D" Then
                        My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_d_n.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                    ElseIf DRV = "C" Then
                        My.Computer.FileSystem.CopyFile(DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー_c_n.ini", DRV + ":\DTS-CAD\プラン検索\プラン検索ツリー.ini", True)
                    End If

                End If

            End If

            'grouplist更新

            '部材_ｶｽﾀﾏｲｽﾞ
            Dim SW1 As StreamWriter = New StreamWriter(DRV + ":\DTS-CAD\MASTER\部材_ｶｽﾀﾏｲｽﾞ\group.lst", False, System.Text.Encoding.Default)
            SW1.Write(ZRSgrouplist)
            SW1.Close()

            'ｺｰﾃﾞｨﾈｰﾄ_ｶｽﾀﾏｲｽﾞ
            Dim SW2 As StreamWriter = New StreamWriter(DRV + ":\DTS-CAD\MASTER\ｺｰﾃﾞｨﾈｰﾄ_ｶｽﾀﾏｲｽﾞ\group.lst", False, System.Text.Encoding.Default)
            SW2.Write(ZRSgrouplist)
            SW2.Close()

            '素材_ｶｽﾀﾏｲｽﾞ
            Dim SW3 As StreamWriter = New StreamWriter(DRV + ":\DTS-CAD\MASTER\素材_ｶｽﾀﾏｲｽﾞ\group.lst", False, System.Text.Encoding.Default)
            SW3.Write(ZRSgrouplist)
            SW3.Close()

            ' The dialog shows the applied marks. After it closes the form is disposed and the
            ' process ends, so control never returns to Load.
            nextForm.ShowDialog()
            nextForm.Dispose()
            End
        Catch ex As Exception
            ' Shows the failure message, then ends the process.
            MessageBox.Show(ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
        End Try

    End Sub

    '===================================================================================================
    '===================================================================================================
    'ZRS-out processing
    '===================================================================================================
    '===================================================================================================
    Public Sub MethodZRSOUT()

        Try

            '以下の処理は建物defフォルダが存在する場合のみ実施し消す
            Dim ZRSMASTER As String = DRV + ":\DTS-CAD\MASTER\建物def"
            ' Only the two live folders that MethodZRSIN builds are removed. The _bk backups and
            ' the variant source folders are left untouched.
            If Directory.Exists(ZRSMASTER) = True Then 'zrs
                Dim dirInfo As New System.IO.DirectoryInfo(ZRSMASTER) 'zrs
                ' Read-only flags are cleared through the whole tree first, because a recursive
                ' Delete fails on read-only entries.
                RemoveReadonlyAttribute(dirInfo)
                dirInfo.Delete(True)
            End If

            'templateフォルダが存在する場合のみ消す
            Dim ZRSMASTERTEMP As String = DRV + ":\DTS-CAD\MASTER\template"
            ' If the first deletion throws, this step is skipped by the Catch. Any folder left
            ' behind will be handled by MethodZRSIN, which moves existing live folders aside
            ' before rebuilding them.
            If Directory.Exists(ZRSMASTERTEMP) = True Then 'zrs
                Dim dirInfoTemp As New System.IO.DirectoryInfo(ZRSMASTERTEMP)
                RemoveReadonlyAttribute(dirInfoTemp)
                dirInfoTemp.Delete(True)
            End If

            End

        Catch ex As Exception
            End
        End Try

    End Sub

    '===================================================================================================
    '===================================================================================================
    'BLC processing
    '===================================================================================================
    '===================================================================================================
    Public Sub MethodBLC()

        Try

            '2018_1_18 Update SVR BEGIN
            Dim request As New Devices.Network
            ' Unlike the probe in Load, a failed probe here jumps to the Catch, so the key
            ' download below is skipped as well. Control then returns to Load, which ends the
            ' process.
            request.DownloadFile(UPDPATH + "ALL/ping.dat", DRV + ":\DTS-CAD\INTGR\ping.dat", "", "", False, 3000, True, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
            System.IO.File.Delete(DRV + ":\DTS-CAD\INTGR\ping.dat")
            '2018_1_18 Update SVR END

            If System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() Then

                'フォレックスの有無を検索
                If Directory.Exists("C:\FOLEX") = True Then
                    ' Triggered by the existence of the folder on drive C, whereas MethodZRSIN
                    ' tests for the executable. The destination is overwritten, with a 60-second
                    ' timeout.
                    My.Computer.Network.DownloadFile(UPDPATH + "ALL/EOG/cryptkey.dat", DRV + ":\DTS-CAD\MASTER\cryptkey.dat", "", "", False, 60000, True, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                End If

            End If

        Catch ex As Exception
        End Try

    End Sub

    '===================================================================================================
    '===================================================================================================
    'SSC processing
    '===================================================================================================
    '===================================================================================================
    Public Sub MethodSSC()

        Try

            '2018_1_18 Update SVR BEGIN
            Dim request As New Devices.Network
            ' As in MethodBLC, a failing probe skips all the remaining work in this method.
            request.DownloadFile(UPDPATH + "ALL/ping.dat", DRV + ":\DTS-CAD\INTGR\ping.dat", "", "", False, 3000, True, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
            System.IO.File.Delete(DRV + ":\DTS-CAD\INTGR\ping.dat")
            '2018_1_18 Update SVR END

            If System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() Then

                '対応会社の確認

                'ChipData.iniの参照
                Dim CMFCA As String = ""
                Dim SYSCNP As String

                ' Only the fourth line of this file is used. If the file is missing, CMFCA stays
                ' empty and no download happens.
                SYSCNP = DRV + ":\DTS-CAD\bin\config\ChipData.ini"

                If File.Exists(SYSCNP) = True Then

                    Dim sr As System.IO.StreamReader

                    ' RichTextBox1 is used only as a line splitter for the file contents and is
                    ' never shown.
                    RichTextBox1.Clear()
                    sr = New IO.StreamReader(SYSCNP, System.Text.Encoding.Default)

                    Dim sb As New Text.StringBuilder(CInt(New System.IO.FileInfo(SYSCNP).Length))

                    While sr.Peek() <> -1
                        sb.Append(sr.ReadLine() + Chr(13) + Chr(10))
                    End While
                    sr.Close()
                    RichTextBox1.Text = sb.ToString

                    ' Lines(3) is the fourth line. For example, "カスタマイズ=34" gives "34". A file
                    ' with fewer than four lines throws, and the Catch ends the method silently.
                    CMFCA = RichTextBox1.Lines(3).Replace("カスタマイズ=", "")

                End If

                'データ準備
                If CMFCA = "21" Then
                    ' Codes 21 and 22 fetch the same key file, 34 fetches a different one, and any
                    ' other code downloads nothing. All three cases write to the same destination
                    ' that MethodBLC uses.
                    My.Computer.Network.DownloadFile(UPDPATH + "ALL/EOG/cryptkey.dat", DRV + ":\DTS-CAD\MASTER\cryptkey.dat", "", "", False, 60000, True, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                ElseIf CMFCA = "22" Then
                    My.Computer.Network.DownloadFile(UPDPATH + "ALL/EOG/cryptkey.dat", DRV + ":\DTS-CAD\MASTER\cryptkey.dat", "", "", False, 60000, True, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                ElseIf CMFCA = "34" Then
                    My.Computer.Network.DownloadFile(UPDPATH + "ALL/SSC/cryptkey.dat", DRV + ":\DTS-CAD\MASTER\cryptkey.dat", "", "", False, 60000, True, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                End If

            End If

        Catch ex As Exception
            'インターネットに接続してない場合
        End Try

    End Sub

    '2つの文字列に挟まれた文字列を取り出して呼び出し元へ渡す
    Function GetBetweenStrings(ByVal str1 As String, ByVal str2 As String, ByVal orgStr As String) As String
        '含まれる文字数を求める
        Dim Cnt1 As Integer = str1.Length
        '文字列1の存在する位置を取得
        Dim p As Integer = orgStr.IndexOf(str1)

        ' Worked example: orgStr "A=5" + CRLF + "B" with str1 "A=" gives p = 0, so the first 2
        ' characters are removed. strim becomes "5" + CRLF + "B", the newline is found at index 1,
        ' and strim ends as "5". The callers test Contains beforehand, so str1 is expected to be
        ' present.
        Try
            '切り取る。
            strim = orgStr.Remove(0, p + Cnt1)
            '文字列2の存在する位置を取得
            Dim p2 As Integer = strim.IndexOf(str2)
            '切り取る。
            strim = strim.Remove(p2)

        Catch ex As Exception
            ' On any failure the whole input is returned, but strim keeps whatever was assigned
            ' before the throw. That is the text after str1 when only str2 is missing.
            Return orgStr
        End Try
        '結果返す！
        Return strim

    End Function
    ''' <summary>
    ''' This field carries the helper's result between calls. MethodUPDBEF reads it instead of the
    ''' return value, so each read must come directly after the matching call.
    ''' </summary>
    Private strim As String = ""

    ''' <summary>
    ''' Walks the tree depth-first, clearing the read-only flag on the folder, then on its files,
    ''' then on each subfolder in turn. Setting Normal replaces the whole attribute set, so hidden
    ''' or system flags are cleared too, but only on entries that were read-only.
    ''' </summary>
    Public Shared Sub RemoveReadonlyAttribute(ByVal dirInfo As System.IO.DirectoryInfo)
        '[Readonly]属性ならば、[Readonly]属性をはずす
        If (dirInfo.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
            dirInfo.Attributes = IO.FileAttributes.Normal
        End If

        '配下のファイルの[Readonly]属性をはずす
        For Each fileInfo As System.IO.FileInfo In dirInfo.GetFiles()
            If (fileInfo.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                fileInfo.Attributes = IO.FileAttributes.Normal
            End If
        Next

        '再帰処理
        For Each childDirInfo As System.IO.DirectoryInfo In dirInfo.GetDirectories()
            ' The recursion is as deep as the folder nesting. Each subfolder is fully processed
            ' before its next sibling.
            RemoveReadonlyAttribute(childDirInfo)
        Next
    End Sub

End Class
