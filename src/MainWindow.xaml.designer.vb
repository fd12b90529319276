<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents MainTabControl As System.Windows.Controls.TabControl

    Friend WithEvents cb_EULA As System.Windows.Controls.CheckBox

    Friend WithEvents tab_Auth As System.Windows.Controls.TabItem

    Friend WithEvents tb_AccountID As System.Windows.Controls.TextBox

    Friend WithEvents btnAuthNext As System.Windows.Controls.Button

    Friend WithEvents tab_Install As System.Windows.Controls.TabItem

    Friend WithEvents txtAdminMsg As System.Windows.Controls.TextBlock

    Friend WithEvents btnInstallationNext As System.Windows.Controls.Button

    Friend WithEvents btn_LaunchExcel As System.Windows.Controls.Button

    Friend WithEvents img_Image As System.Windows.Controls.Image

    Friend WithEvents InstallationInfoBlock As System.Windows.Controls.Label

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/PelleLia;component/mainwindow.xaml", System.UriKind.Relative)

        #ExternalSource("..\..\MainWindow.xaml",36)
        System.Windows.Application.LoadComponent(Me, resourceLocater)

        #End ExternalSource
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.MainTabControl = CType(target,System.Windows.Controls.TabControl)
            Return
        End If
        If (connectionId = 2) Then
            Me.cb_EULA = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 3) Then
            Me.tab_Auth = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 4) Then
            Me.tb_AccountID = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 5) Then
            Me.btnAuthNext = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnAuthNext.Click, New System.Windows.RoutedEventHandler(AddressOf Me.Button_AuthenticateAndNext_Click)
            Return
        End If
        If (connectionId = 6) Then
            Me.tab_Install = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 7) Then
            Me.txtAdminMsg = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 8) Then
            Me.btnInstallationNext = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 9) Then
            Me.btn_LaunchExcel = CType(target,System.Windows.Controls.Button)
            Return
        End If
        If (connectionId = 10) Then
            Me.img_Image = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 11) Then
            Me.InstallationInfoBlock = CType(target,System.Windows.Controls.Label)
            AddHandler Me.InstallationInfoBlock.MouseDoubleClick, New System.Windows.Input.MouseButtonEventHandler(AddressOf Me.InstallationInfoBlock_MouseDoubleClick)
            AddHandler Me.InstallationInfoBlock.MouseRightButtonUp, New System.Windows.Input.MouseButtonEventHandler(AddressOf Me.InstallationInfoBlock_MouseRightButtonUp)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
