Partial Class WordJSV82007Ribbon
    Inherits Microsoft.Office.Tools.Ribbon.OfficeRibbon

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Tab1 = New Microsoft.Office.Tools.Ribbon.RibbonTab
        Me.COMJSVRAddin = New Microsoft.Office.Tools.Ribbon.RibbonGroup
        Me.ButtonGroup1 = New Microsoft.Office.Tools.Ribbon.RibbonButtonGroup
        Me.JUMPEXITEBTN = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.TransMethodBtn = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.ALLTransBTN = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.SelTransBTN = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.RefReibunBTN = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.EnvSettingBTN = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.HelpMenu = New Microsoft.Office.Tools.Ribbon.RibbonMenu
        Me.ExciteHelpBTN = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.VerInfoBTN = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.TransStateBTN = New Microsoft.Office.Tools.Ribbon.RibbonButton
        Me.Tab1.SuspendLayout()
        Me.COMJSVRAddin.SuspendLayout()
        Me.ButtonGroup1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.Tab1.Groups.Add(Me.COMJSVRAddin)
        Me.Tab1.Label = "TabAddIns"
        Me.Tab1.Name = "Tab1"
        '
        'COMJSVRAddin
        '
        Me.COMJSVRAddin.Items.Add(Me.ButtonGroup1)
        Me.COMJSVRAddin.Items.Add(Me.HelpMenu)
        Me.COMJSVRAddin.Label = "エキサイトオフィス翻訳"
        Me.COMJSVRAddin.Name = "COMJSVRAddin"
        '
        'ButtonGroup1
        '
        Me.ButtonGroup1.Items.Add(Me.JUMPEXITEBTN)
        Me.ButtonGroup1.Items.Add(Me.TransMethodBtn)
        Me.ButtonGroup1.Items.Add(Me.ALLTransBTN)
        Me.ButtonGroup1.Items.Add(Me.SelTransBTN)
        Me.ButtonGroup1.Items.Add(Me.RefReibunBTN)
        Me.ButtonGroup1.Items.Add(Me.EnvSettingBTN)
        Me.ButtonGroup1.Name = "ButtonGroup1"
        '
        'JUMPEXITEBTN
        '
        Me.JUMPEXITEBTN.Image = My.Resources.Resources.ExOf16
        Me.JUMPEXITEBTN.Label = "Button1"
        Me.JUMPEXITEBTN.Name = "JUMPEXITEBTN"
        Me.JUMPEXITEBTN.ScreenTip = "エキサイト翻訳サイトへジャンプします"
        Me.JUMPEXITEBTN.ShowImage = True
        Me.JUMPEXITEBTN.ShowLabel = False
        '
        'TransMethodBtn
        '
        Me.TransMethodBtn.Label = "韓国語→日本語"
        Me.TransMethodBtn.Name = "TransMethodBtn"
        Me.TransMethodBtn.ScreenTip = "翻訳言語の指定"
        Me.TransMethodBtn.SuperTip = "翻訳言語を指定します"
        '
        'ALLTransBTN
        '
        Me.ALLTransBTN.Label = "全文翻訳"
        Me.ALLTransBTN.Name = "ALLTransBTN"
        Me.ALLTransBTN.ScreenTip = "全文翻訳"
        Me.ALLTransBTN.SuperTip = "文書全体を翻訳します"
        '
        'SelTransBTN
        '
        Me.SelTransBTN.Label = "範囲指定翻訳"
        Me.SelTransBTN.Name = "SelTransBTN"
        Me.SelTransBTN.ScreenTip = "範囲指定翻訳"
        Me.SelTransBTN.SuperTip = "選択した範囲を翻訳します"
        '
        'RefReibunBTN
        '
        Me.RefReibunBTN.Label = "文例参照"
        Me.RefReibunBTN.Name = "RefReibunBTN"
        Me.RefReibunBTN.ScreenTip = "文例参照"
        Me.RefReibunBTN.SuperTip = "文例参照を起動します"
        '
        'EnvSettingBTN
        '
        Me.EnvSettingBTN.Image = My.Resources.Resources.btnCfg
        Me.EnvSettingBTN.Label = "設定"
        Me.EnvSettingBTN.Name = "EnvSettingBTN"
        Me.EnvSettingBTN.ScreenTip = "設定"
        Me.EnvSettingBTN.ShowImage = True
        Me.EnvSettingBTN.ShowLabel = False
        Me.EnvSettingBTN.SuperTip = "翻訳時の動作を設定します"
        '
        'HelpMenu
        '
        Me.HelpMenu.Items.Add(Me.ExciteHelpBTN)
        Me.HelpMenu.Items.Add(Me.VerInfoBTN)
        Me.HelpMenu.Items.Add(Me.TransStateBTN)
        Me.HelpMenu.Label = "ヘルプ"
        Me.HelpMenu.Name = "HelpMenu"
        '
        'ExciteHelpBTN
        '
        Me.ExciteHelpBTN.Label = "ヘルプ"
        Me.ExciteHelpBTN.Name = "ExciteHelpBTN"
        Me.ExciteHelpBTN.ShowImage = True
        '
        'VerInfoBTN
        '
        Me.VerInfoBTN.Label = "バージョン情報"
        Me.VerInfoBTN.Name = "VerInfoBTN"
        Me.VerInfoBTN.ShowImage = True
        '
        'TransStateBTN
        '
        Me.TransStateBTN.Label = "ご利用状況"
        Me.TransStateBTN.Name = "TransStateBTN"
        Me.TransStateBTN.ShowImage = True
        '
        'WordJSV82007Ribbon
        '
        Me.Name = "WordJSV82007Ribbon"
        Me.RibbonType = "Microsoft.Word.Document"
        Me.Tabs.Add(Me.Tab1)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.COMJSVRAddin.ResumeLayout(False)
        Me.COMJSVRAddin.PerformLayout()
        Me.ButtonGroup1.ResumeLayout(False)
        Me.ButtonGroup1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents COMJSVRAddin As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents EnvSettingBTN As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents TransMethodBtn As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ALLTransBTN As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents SelTransBTN As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ButtonGroup1 As Microsoft.Office.Tools.Ribbon.RibbonButtonGroup
    Friend WithEvents JUMPEXITEBTN As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents RefReibunBTN As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ExciteHelpBTN As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents VerInfoBTN As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents TransStateBTN As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents HelpMenu As Microsoft.Office.Tools.Ribbon.RibbonMenu
End Class
