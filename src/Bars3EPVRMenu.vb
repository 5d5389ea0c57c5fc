''' <summary>
''' Serves as the program's startup menu window: on load it fills a description label, sets option
''' flags and their check marks, and draws three recent-file lists, and each menu item then opens a
''' separate form. Handlers pass their intent to those forms only through shared variables set just
''' before Show, chiefly InOut (0 when reading, 1 when saving), KindPost (1 to 7 for the
''' post-processing menus), KindVEqua and the file names Fstruct, Fm and Fmat. Most data-dependent
''' menus first call DataStoreCheck and open their form only when the returned Chk is not 7. Each
''' recent-file list fills six menu items, and its Popup handler redraws the items only while the
''' matching KnewUFile flag is above zero; every redraw resets that flag to 0.
''' </summary>
Public Class Bars3EPVRMenu
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナで生成されたコード "

    ''' <summary>
    ''' Runs the default instance from My.Forms, so any code that refers to My.Forms.Bars3EPVRMenu
    ''' reaches this same window; the STAThread attribute is required for Windows Forms message
    ''' handling and common dialogs.
    ''' </summary>
    <System.STAThread()> _
    Public Shared Sub Main()
        ' アプリケーションのメイン エントリ ポイント
        System.Windows.Forms.Application.Run(My.Forms.Bars3EPVRMenu)
    End Sub

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

#End Region


    '既存ファイルを開いて構造の作画
    Private Sub UFileAOpen(ByVal i As Integer)
        ' The path chosen from slot i (1 to 6, one per UseFileA item) is stored before the form is
        ' created, so it is already in place when AnalVDat6a is shown.
        Fstruct = UFileA(i)
        ' InOut is 0 here because the form is opened to read a file; the save menus set it to 1.
        InOut = 0
        ' Show is modeless, so this method returns at once and the menu stays usable while the new
        ' form is open.
        Dim fFileOpen As New AnalVDat6a
        fFileOpen.Show()
    End Sub


    '最近使用したファイルの表示
    Private Sub UFileAtreat()
        Dim j As Integer
        ' The first item is set here because the Select Case has no case 1; on each pass j picks
        ' the item and the list slot with the same number, so slot 3 fills UseFileA3.
        Dim newtext As System.Windows.Forms.MenuItem = UseFileA1
        '
        j = 1
        Do
            Select Case j
                Case 2 : newtext = UseFileA2
                Case 3 : newtext = UseFileA3
                Case 4 : newtext = UseFileA4
                Case 5 : newtext = UseFileA5
                Case 6 : newtext = UseFileA6
            End Select
            ' An empty slot disables its item and blanks its text, so a list with two entries
            ' leaves items 3 to 6 greyed and empty.
            If UFileA(j) <> "" Then
                newtext.Enabled = True
                ' Str gives a positive number a leading space, which LTrim removes; for j = 2 the
                ' text becomes "2: " followed by the stored path.
                newtext.Text = LTrim(Str(j)) & ": " & UFileA(j)
            Else
                newtext.Enabled = False
                newtext.Text = ""
            End If
            j = j + 1
        Loop Until j > 6
        ' Clearing the flag after the redraw stops UseFileA_Popup from rebuilding the items again
        ' until the flag is set above zero once more.
        KnewUFileA = 0
    End Sub


    '既存ファイルを開いて梁要素データの入力
    Private Sub UFileBOpen(ByVal i As Integer)
        ' Fm is also the name quoted in the unsaved-changes warning in MenuEnd_Click, so opening a
        ' recent file here changes that message as well.
        Fm = UFileB(i)
        InOut = 0
        Dim fFileOpen As New AnalDat6
        fFileOpen.Show()
    End Sub

    '最近使用したファイルの表示
    Private Sub UFileBtreat()
        Dim j As Integer
        ' Same loop as UFileAtreat, run over UFileB and the six UseFileB items.
        Dim newtext As System.Windows.Forms.MenuItem = UseFileB1
        '
        j = 1
        Do
            Select Case j
                Case 2 : newtext = UseFileB2
                Case 3 : newtext = UseFileB3
                Case 4 : newtext = UseFileB4
                Case 5 : newtext = UseFileB5
                Case 6 : newtext = UseFileB6
            End Select
            If UFileB(j) <> "" Then
                newtext.Enabled = True
                newtext.Text = LTrim(Str(j)) & ": " & UFileB(j)
            Else
                newtext.Enabled = False
                newtext.Text = ""
            End If
            j = j + 1
        Loop Until j > 6
        KnewUFileB = 0
    End Sub


    '既存ファイルを開いて材料データの読み込み
    Private Sub UFileCOpen(ByVal i As Integer)
        ' Fmat takes the chosen material file, and InOut is 0 as for the other read paths, before
        ' Bars3EPMDat6 is shown.
        Fmat = UFileC(i)
        InOut = 0
        Dim fFileOpen As New Bars3EPMDat6
        fFileOpen.Show()
    End Sub

    '最近使用したファイルの表示
    Private Sub UFileCtreat()
        Dim j As Integer
        ' Same loop as UFileAtreat, run over UFileC and the six UseFileC items.
        Dim newtext As System.Windows.Forms.MenuItem = UseFileC1
        '
        j = 1
        Do
            Select Case j
                Case 2 : newtext = UseFileC2
                Case 3 : newtext = UseFileC3
                Case 4 : newtext = UseFileC4
                Case 5 : newtext = UseFileC5
                Case 6 : newtext = UseFileC6
            End Select
            If UFileC(j) <> "" Then
                newtext.Enabled = True
                newtext.Text = LTrim(Str(j)) & ": " & UFileC(j)
            Else
                newtext.Enabled = False
                newtext.Text = ""
            End If
            j = j + 1
        Loop Until j > 6
        KnewUFileC = 0
    End Sub

    'メニューの初期処理
    Private Sub Bars3EPVRMenu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Sets shared values first, then options, then the recent-file menus, so the menu state
        ' matches the loaded data before the user can click anything.
        Dim ss As String
        Dim s1, s2, s3, s4, s5, s6, s7, s8, s9, s10 As String
        'フォルダの設定
        DirOpen = Application.StartupPath
        '計算対象材料特性数
        Mprop = 14

        s1 = "トラス、ラーメン、両者混合で振動外力への応答変化を弾塑性解析"
        s2 = "Bars3Dの構造データを使用（部材は適宜分割しておく）"
        s3 = "振動外力は任意に設定可能"
        s4 = "ＭＫ型およびＭＣＫ型の振動方程式に対応"
        s5 = "［ＭＫ型］ Ｍｕ'' + Ｋｕ = ｆ"
        s6 = "［ＭＣＫ型］ Ｍｕ'' ＋ Ｃｕ' ＋ Ｋｕ ＝ ｆ"
        s7 = "Ｍ：質量マトリックス"
        s8 = "Ｃ：減衰マトリックス"
        s9 = "Ｋ：剛性マトリックス"
        s10 = "ｆ：振動外力（加速度設定も可能）"
        ' Cr is CrLf, and doubled Cr values put blank lines between groups of the description,
        ' which covers the analysis type and the MK and MCK vibration equations.
        Cr = ControlChars.CrLf
        ss = s1 & Cr & Cr & s2 & Cr & s3 & Cr & Cr & s4
        ss = ss & Cr & s5 & Cr & s6
        ss = ss & Cr & Cr & s7 & Cr & s8
        Label1.Text = ss & Cr & s9 & Cr & s10

        'オプションファイルの読み込み
        KdataBackup = 1        'テスト用に設定
        ' Both flags are set to 1 before OptFileIn, so they stay 1 unless that call changes them;
        ' the check marks below then mirror whatever values result.
        MultiColor = 1         'テスト用に設定
        Call OptFileIn()
        'バックアップファイルの作成のチェック
        If KdataBackup > 0 Then
            ' Only the checked case is set here; if a flag ends at 0, the item keeps the check
            ' state it had when the form was created.
            MenuItem2.Checked = True
        End If
        '材料別色分けのチェック
        If MultiColor > 0 Then
            MenuItem3.Checked = True
        End If

        '最近使用したファイルの読み込み
        Call UseFileAIn()
        ' Each list is read and then drawn into its menu at once, and each draw leaves its
        ' KnewUFile flag at 0.
        Call UFileAtreat()
        Call UseFileBIn()
        Call UFileBtreat()
        Call UseFileCIn()
        Call UFileCtreat()
    End Sub

    '============ 構造ファイル読み込み ========================================
    Private Sub MenuFileA0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileA0.Click
        Dim fFileOpen2 As New AnalVDat6a
        fFileOpen2.Show()
    End Sub

    '============ マトリックスデータ計算 =======================================
    Private Sub MenuFileA1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileA1.Click
        Dim fFileIn2 As New Bars3EPVRDat3
        fFileIn2.Show()
    End Sub

    '=========== 解析データへ保存 ============================================
    Private Sub MenuFileA2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileA2.Click
        ' fName starts empty, so if Fstruct is empty Fm is left unchanged rather than being set to
        ' a bare "VR.dat".
        Dim fName As String = ""
        If Fstruct <> "" Then
            ' FileName is given Fstruct and fName to fill, and Fm is then built by appending
            ' "VR.dat" to fName.
            Call FileName(Fstruct, fName)
            Fm = fName & "VR.dat"
        End If
        ' Every save started from this menu resets KindVEqua to 0 before AnalDat6 opens.
        KindVEqua = 0
        InOut = 1
        Dim fFileOut As New AnalDat6
        fFileOut.Show()
    End Sub

    '============ 構造の作画 ===================================================
    Private Sub MenuFileA3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileA3.Click
        ' Elem3DPrep runs before the drawing form is created, so its work is finished by the time
        ' Bars3VRDraw is shown.
        Call Elem3DPrep()
        Dim fFileOpen1 As New Bars3VRDraw
        fFileOpen1.Show()
    End Sub

    '============ データファイル読み込み =======================================
    Private Sub MenuFile0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile0.Click
        Dim Chk As Integer
        ' Chk starts at 0 and is passed to DataStoreCheck; the form opens for any value other than
        ' 7, so it also opens if the call leaves Chk at 0.
        Call DataStoreCheck(Chk)
        '必要なデータが入力されている場合のみ
        If Chk <> 7 Then
            ' This guarded read path and the unguarded save in MenuFile2_Click use the same
            ' AnalDat6 form, and only InOut distinguishes them.
            InOut = 0
            Dim fFileOpen3 As New AnalDat6
            fFileOpen3.Show()
        End If
    End Sub

    '============ データ入力・修正 =======================================
    Private Sub MenuFile1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile1.Click
        Dim fFileOpen4 As New Bars3EPVRDat1
        fFileOpen4.Show()
    End Sub

    '============ データファイルへ保存 =======================================
    Private Sub MenuFile2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFile2.Click
        ' Unlike the read menu, saving has no DataStoreCheck guard.
        InOut = 1
        Dim fFileOpen5 As New AnalDat6
        fFileOpen5.Show()
    End Sub

    '============ 計算 =======================================================
    Private Sub MenuCal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCal.Click
        Dim Chk As Integer
        Call DataStoreCheck(Chk)
        '必要なデータが入力されている場合のみ
        If Chk <> 7 Then
            ' The calculation form opens under the same Chk rule as the other guarded menus.
            Dim fFileC As New Bars3EPVRCalc
            fFileC.Show()
        End If
    End Sub

    '============ 変位図の作画 ===================================================
    Private Sub MenuDisp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDisp.Click
        Dim Chk As Integer
        Call DataStoreCheck(Chk)
        '必要なデータが入力されている場合のみ
        If Chk <> 7 Then
            ' KindPost selects the mode of Bars3EPVRPost: 1 for MenuDisp, 2 for MenuStDraw, 3 for
            ' MenuGraph, 4 for MenuAnimate, 5 for MenuFourier, 6 for MenuPostM and 7 for
            ' MenuPostKD, each opening a new instance.
            KindPost = 1
            Dim fFileDraw As New Bars3EPVRPost
            fFileDraw.Show()
        End If
    End Sub

    '============ グラフデータの作成 =========================================
    Private Sub MenuGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuGraph.Click
        Dim Chk As Integer
        Call DataStoreCheck(Chk)
        '必要なデータが入力されている場合のみ
        If Chk <> 7 Then
            KindPost = 3
            Dim fFileGraph As New Bars3EPVRPost
            fFileGraph.Show()
        End If
    End Sub

    '============ プログラム終了処理 =========================================
    Private Sub MenuEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEnd.Click
        Dim comResult As MsgBoxResult
        Dim mes As String
        '
        If KdataChange > 0 Then
            ' Fm is named in the warning, so the message shows the current analysis data file
            ' name.
            mes = Fm & "ファイルが変更されていますが、保存なしでよいですか？"
            comResult = MsgBox(mes, MsgBoxStyle.YesNo, "データ変更の警告")
            ' Yes ends the program at once; No exits the handler and leaves it running. End stops
            ' the process without raising form closing events.
            If comResult = MsgBoxResult.Yes Then
                End
            Else
                Exit Sub
            End If
        End If
        End
    End Sub

    '============ アニメーション ==============================================
    Private Sub MenuAnimate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAnimate.Click
        Dim Chk As Integer
        Call DataStoreCheck(Chk)
        '必要なデータが入力されている場合のみ
        If Chk <> 7 Then
            KindPost = 4
            Dim fFileAni As New Bars3EPVRPost
            fFileAni.Show()
        End If
    End Sub

    '============ 応力図の作画 =========================================
    Private Sub MenuStDraw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuStDraw.Click
        Dim Chk As Integer
        Call DataStoreCheck(Chk)
        '必要なデータが入力されている場合のみ
        If Chk <> 7 Then
            KindPost = 2
            Dim fFileStDraw As New Bars3EPVRPost
            fFileStDraw.Show()
        End If
    End Sub

    '============ 構造の作画 用最近使用したファイルの表示 ====================================================
    Private Sub UseFileA_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseFileA.Popup
        '最近使用したファイルの表示
        If KnewUFileA > 0 Then
            ' The list is redrawn only when its flag is above zero, so opening the menu when
            ' nothing has changed leaves the items as they are.
            Call UFileAtreat()
        End If
    End Sub

    '============ データ入力 用最近使用したファイルの表示 ====================================================
    Private Sub UseFileB_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseFileB.Popup
        '最近使用したファイルの表示
        If KnewUFileB > 0 Then
            ' Same rule as UseFileA_Popup, applied to KnewUFileB and UFileBtreat.
            Call UFileBtreat()
        End If
    End Sub

    '既存ファイルを開いて構造の作画
    Private Sub UseFileA1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA1.Click
        ' Each item passes its own number, which matches the slot that UFileAtreat wrote into that
        ' item's text.
        Call UFileAOpen(1)
    End Sub
    Private Sub UseFileA2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA2.Click
        Call UFileAOpen(2)
    End Sub
    Private Sub UseFileA3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA3.Click
        Call UFileAOpen(3)
    End Sub
    Private Sub UseFileA4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA4.Click
        Call UFileAOpen(4)
    End Sub
    Private Sub UseFileA5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA5.Click
        Call UFileAOpen(5)
    End Sub
    Private Sub UseFileA6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileA6.Click
        Call UFileAOpen(6)
    End Sub

    '既存ファイルを開いて梁要素データの入力
    Private Sub UseFileB1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileB1.Click
        ' Items 1 to 6 map to slots 1 to 6 of UFileB through UFileBOpen.
        Call UFileBOpen(1)
    End Sub
    Private Sub UseFileB2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileB2.Click
        Call UFileBOpen(2)
    End Sub
    Private Sub UseFileB3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileB3.Click
        Call UFileBOpen(3)
    End Sub
    Private Sub UseFileB4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileB4.Click
        Call UFileBOpen(4)
    End Sub
    Private Sub UseFileB5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileB5.Click
        Call UFileBOpen(5)
    End Sub
    Private Sub UseFileB6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileB6.Click
        Call UFileBOpen(6)
    End Sub

    '============ オプション -> バックアップファイル設定 =======================
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        '既にチェックされている場合
        If MenuItem2.Checked = True Then
            ' The check mark and KdataBackup are flipped together so they stay equal, and
            ' OptFileOut is called after every toggle.
            MenuItem2.Checked = False
            KdataBackup = 0
        Else
            MenuItem2.Checked = True
            KdataBackup = 1
        End If
        Call OptFileOut()
    End Sub
    '============ オプション -> 材料別色分け ===============================
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        '既にチェックされている場合
        If MenuItem3.Checked = True Then
            ' Same toggle as MenuItem2_Click, applied to MultiColor, and again followed by
            ' OptFileOut.
            MenuItem3.Checked = False
            MultiColor = 0
        Else
            MenuItem3.Checked = True
            MultiColor = 1
        End If
        Call OptFileOut()
    End Sub

    '============ 応答変位の周波数分析 ==============================================
    Private Sub MenuFourier_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFourier.Click
        Dim Chk As Integer
        Call DataStoreCheck(Chk)
        '必要なデータが入力されている場合のみ
        If Chk <> 7 Then
            KindPost = 5
            Dim fFileFou As New Bars3EPVRPost
            fFileFou.Show()
        End If
    End Sub

    '============ 端数処理 =======================================
    Private Sub MenuPostM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPostM.Click
        Dim Chk As Integer
        Call DataStoreCheck(Chk)
        '必要なデータが入力されている場合のみ
        If Chk <> 7 Then
            ' Mode 6 uses the same Chk guard and the same post-processing form as the other
            ' KindPost menus.
            KindPost = 6
            Dim fFileFou As New Bars3EPVRPost
            fFileFou.Show()
        End If
    End Sub

    '============ 主要値表示 =======================================
    Private Sub MenuPostKD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPostKD.Click
        Dim Chk As Integer
        Call DataStoreCheck(Chk)
        '必要なデータが入力されている場合のみ
        If Chk <> 7 Then
            KindPost = 7
            Dim fFileFou As New Bars3EPVRPost
            fFileFou.Show()
        End If
    End Sub

    '============ 材料データファイル読み込み =======================================
    Private Sub MenuMat0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMat0.Click
        Dim Chk As Integer
        Call DataStoreCheck(Chk)
        '必要なデータが入力されている場合のみ
        If Chk <> 7 Then
            ' Reading material data is guarded by DataStoreCheck and opens Bars3EPMDat6 with InOut
            ' 0.
            InOut = 0
            Dim fFileOpen4 As New Bars3EPMDat6
            fFileOpen4.Show()
        End If
    End Sub

    '============ データ入力・修正 =======================================
    Private Sub MenuMat1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMat1.Click
        ' Opening the material editing form has no DataStoreCheck guard.
        Dim fFileOpen4 As New Bars3EPMDat1
        fFileOpen4.Show()
    End Sub

    '============ データファイルへ保存 =======================================
    Private Sub MenuMat2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMat2.Click
        ' Saving material data sets InOut to 1 for the same Bars3EPMDat6 form, without a guard.
        InOut = 1
        Dim fFileOpen4 As New Bars3EPMDat6
        fFileOpen4.Show()
    End Sub

    '============ 材料データ 用最近使用したファイルの表示 ====================================================
    Private Sub UseFileC_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseFileC.Popup
        '最近使用したファイルの表示
        If KnewUFileC > 0 Then
            ' The material list follows the same redraw rule as the other two lists, keyed on
            ' KnewUFileC.
            Call UFileCtreat()
        End If
    End Sub

    '既存ファイルを開いて材料データの読み込み
    Private Sub UseFileC1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileC1.Click
        ' Items 1 to 6 map to slots 1 to 6 of UFileC through UFileCOpen.
        Call UFileCOpen(1)
    End Sub
    Private Sub UseFileC2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileC2.Click
        Call UFileCOpen(2)
    End Sub
    Private Sub UseFileC3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileC3.Click
        Call UFileCOpen(3)
    End Sub
    Private Sub UseFileC4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileC4.Click
        Call UFileCOpen(4)
    End Sub
    Private Sub UseFileC5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileC5.Click
        Call UFileCOpen(5)
    End Sub
    Private Sub UseFileC6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseFileC6.Click
        Call UFileCOpen(6)
    End Sub
End Class
