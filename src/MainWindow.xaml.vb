' Drives a tabbed installer window that serves as its own binding source: the user accepts the
' license, enters an account id, and the window verifies it, fetches that account's products and
' installs them. Most bound values are computed from My.Settings or private flags, so each setter
' raises PropertyChanged for every dependent property and re-queries both commands' CanExecute.
' Authentication must come before product loading, and product loading sets
' needToInstallCertificate. The all-in-one command then either installs every product in
' EvrinixProducts directly, or first runs an elevated certificate installer and waits on a named
' pipe for its result. When the certificate step cannot run or reports failure, the window falls
' back to installing products one at a time through the second command.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Evrinix_Shared
Imports System.IO.Pipes
Imports System.Net.Http
Imports System.IO.Compression

''' <summary>
''' The constructor sets DataContext to Me, so XAML bindings resolve against these properties, and
''' every derived property needs its change raised by hand from here.
''' </summary>
Class MainWindow
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Class Variables"
    ''' <summary>
    ''' Server-side id returned by GetIdForAccount; it stays -1 until authentication, and only a
    ''' value above zero marks the account verified.
    ''' </summary>
    Private accId As Int32 = -1

    Private _installInProgress As Boolean
    ''' <summary>
    ''' Set by LoadAvailableProducts when the server returns Nothing or an empty list; feeds
    ''' ShowWarningMessage and WarningMessage.
    ''' </summary>
    Private productsNotFound As Boolean
    ''' <summary>
    ''' True when the certificate lookup finds no match; it decides whether the all-in-one install
    ''' must run the certificate installer first.
    ''' </summary>
    Private needToInstallCertificate As Boolean
#End Region

#Region "Properties"
    ''' <summary>
    ''' Visible only when both the Excel and Word install flags are set. InstallProduct sets those
    ''' flags, but bindings re-read this value only when btnInstallationNext_Click raises its
    ''' change.
    ''' </summary>
    Public ReadOnly Property VisibleWhen_AddinsInstalled As Visibility
        Get
            If My.Settings.Installed_Excel And My.Settings.Installed_Word Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

    Public ReadOnly Property PaidFeatureVisibility As Visibility
        Get
            If My.Settings.License_Paid Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

    ''' <summary>
    ''' This and VisibleWhen_EULAIsAccepted are exact complements; cb_EULA_Checked raises both so
    ''' the bindings re-read the setting after the checkbox changes.
    ''' </summary>
    Public ReadOnly Property VisibleWhen_EULANotAccepted As Visibility
        Get
            Return If(My.Settings.AcceptedEULA = False, Visibility.Visible, Visibility.Collapsed)
        End Get
    End Property

    Public ReadOnly Property VisibleWhen_EULAIsAccepted As Visibility
        Get
            Return If(My.Settings.AcceptedEULA = False, Visibility.Collapsed, Visibility.Visible)
        End Get
    End Property

    ''' <summary>
    ''' Half of the window's rendered size, for bindings laid out relative to the window;
    ''' MainWindow_SizeChanged raises both halves on every resize, since nothing else would notify
    ''' them.
    ''' </summary>
    Public ReadOnly Property Half_ActualHeight() As Double
        Get
            Return Me.ActualHeight / 2
        End Get
    End Property

    Public ReadOnly Property Half_ActualWidth() As Double
        Get
            Return Me.ActualWidth / 2
        End Get
    End Property

    Private Sub MainWindow_SizeChanged(sender As Object,
                                       e As SizeChangedEventArgs) _
                                   Handles Me.SizeChanged
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Half_ActualWidth"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Half_ActualHeight"))
    End Sub

    ''' <summary>
    ''' Re-evaluates both commands' CanExecute, disabling the install buttons while an install runs;
    ''' InstallAllComponents and EnableManualInstallation reset it to False.
    ''' </summary>
    Public Property InstallInProgress As Boolean
        Get
            Return _installInProgress
        End Get
        Set(value As Boolean)
            _installInProgress = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("InstallInProgress"))
            AllInOneInstallCommand.RaiseCanExecuteChanged()
            InstallIndividualComponentCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    ''' <summary>
    ''' Products flagged IsEvrinixProduct; the all-in-one path iterates only this list, and its
    ''' setter also refreshes the section that depends on it.
    ''' </summary>
    Private _evrinixProducts As ObservableCollection(Of Product)
    Public Property EvrinixProducts As ObservableCollection(Of Product)
        Get
            Return _evrinixProducts
        End Get
        Private Set(value As ObservableCollection(Of Product))
            _evrinixProducts = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("EvrinixProducts"))
            ' ShowEvrinixComponentInstallationSection depends on this collection, so its binding
            ' is refreshed as well.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ShowEvrinixComponentInstallationSection"))
        End Set
    End Property

    ''' <summary>
    ''' Products without IsEvrinixProduct; these are installed one at a time through
    ''' InstallIndividualComponentCommand.
    ''' </summary>
    Private _customProducts As ObservableCollection(Of Product)
    Public Property CustomProducts As ObservableCollection(Of Product)
        Get
            Return _customProducts
        End Get
        Private Set(value As ObservableCollection(Of Product))
            _customProducts = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("CustomProducts"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ShowCustomComponentInstallationSection"))
        End Set
    End Property

    Private _accVerified As Boolean
    ''' <summary>
    ''' Set to True only in AuthenticateAccount; the warning text and both commands depend on it,
    ''' hence the extra notifications.
    ''' </summary>
    Public Property AccountVerified As Boolean
        Get
            Return _accVerified
        End Get
        Private Set(value As Boolean)
            _accVerified = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("AccountVerified"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ShowWarningMessage"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WarningMessage"))
            AllInOneInstallCommand.RaiseCanExecuteChanged()
            InstallIndividualComponentCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    Private _showSingleStepInstallOptions As Boolean
    ''' <summary>
    ''' True only when products exist and self-update is off. It selects which of the two commands
    ''' can execute and hides both per-product sections; EnableManualInstallation clears it to fall
    ''' back to per-product installs.
    ''' </summary>
    Public Property ShowSingleStepInstallOptions As Boolean
        Get
            Return _showSingleStepInstallOptions
        End Get
        Private Set(value As Boolean)
            _showSingleStepInstallOptions = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ShowSingleStepInstallOptions"))
            AllInOneInstallCommand.RaiseCanExecuteChanged()
            InstallIndividualComponentCommand.RaiseCanExecuteChanged()
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ShowEvrinixComponentInstallationSection"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ShowCustomComponentInstallationSection"))
        End Set
    End Property

    Private _allInOneInstallationSuccessful As Boolean
    Public Property AllInOneInstallSuccessful As Boolean
        Get
            Return _allInOneInstallationSuccessful
        End Get
        Private Set(value As Boolean)
            _allInOneInstallationSuccessful = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("AllInOneInstallSuccessful"))
            AllInOneInstallCommand.RaiseCanExecuteChanged()
            InstallIndividualComponentCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    ''' <summary>
    ''' Example: with ShowSingleStepInstallOptions False and three flagged products this is True;
    ''' with the flag True it is False at any count, because the all-in-one button is used instead.
    ''' </summary>
    Public ReadOnly Property ShowEvrinixComponentInstallationSection As Boolean
        Get
            Return Not ShowSingleStepInstallOptions _
                AndAlso EvrinixProducts IsNot Nothing AndAlso EvrinixProducts.Count > 0
        End Get
    End Property

    Public ReadOnly Property ShowCustomComponentInstallationSection As Boolean
        Get
            Return Not ShowSingleStepInstallOptions _
                AndAlso CustomProducts IsNot Nothing AndAlso CustomProducts.Count > 0
        End Get
    End Property

    Private _showAdminMessage As Boolean
    Public Property ShowAdminMessage As Boolean
        Get
            Return _showAdminMessage
        End Get
        Set(value As Boolean)
            _showAdminMessage = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ShowAdminMessage"))
        End Set
    End Property

    Private _installationStatus As String
    Public Property InstallationStatus As String
        Get
            Return _installationStatus
        End Get
        Set(value As String)
            _installationStatus = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("InstallationStatus"))
        End Set
    End Property

    ''' <summary>
    ''' Hidden only when the license is accepted, the account is verified and products were found.
    ''' Example: accepted and verified but productsNotFound True gives True, and WarningMessage
    ''' falls through to the no-product text.
    ''' </summary>
    Public ReadOnly Property ShowWarningMessage As Boolean
        Get
            Return (Not (My.Settings.AcceptedEULA AndAlso AccountVerified)) OrElse productsNotFound
        End Get
    End Property

    Public ReadOnly Property WarningMessage As String
        Get
            ' Checks the requirements in order, so only the first unmet one is shown; when all are
            ' met the empty string is returned.
            Dim result As String = ""

            If Not My.Settings.AcceptedEULA Then
                result = "You must accept the license agreement before installing"
            ElseIf Not AccountVerified Then
                result = "You must authenticate using a valid account id before installing"
            ElseIf productsNotFound Then
                result = "Sorry, no product is available for your account"
            End If

            Return result
        End Get
    End Property

    Private _allInOneInstallCommand As DelegateCommand(Of Object)
    Public Property AllInOneInstallCommand As DelegateCommand(Of Object)
        Get
            Return _allInOneInstallCommand
        End Get
        Private Set(value As DelegateCommand(Of Object))
            _allInOneInstallCommand = value
        End Set
    End Property

    Private _installIndividualComponentCommand As DelegateCommand(Of Object)
    Public Property InstallIndividualComponentCommand As DelegateCommand(Of Object)
        Get
            Return _installIndividualComponentCommand
        End Get
        Private Set(value As DelegateCommand(Of Object))
            _installIndividualComponentCommand = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Hands settings to General.SaveSettings each time the window loses activation, which also
    ''' covers the install flags InstallProduct writes to My.Settings.
    ''' </summary>
    Private Sub MainWindow_Deactivated(sender As Object,
                                       e As EventArgs) _
                                   Handles Me.Deactivated
        General.SaveSettings()
    End Sub

    ''' <summary>
    ''' Handles both Checked and Unchecked so the license-dependent visibilities and the warning are
    ''' re-read whichever way the box changes.
    ''' </summary>
    Private Sub cb_EULA_Checked(sender As Object,
                                e As RoutedEventArgs) _
                            Handles cb_EULA.Checked,
                                    cb_EULA.Unchecked
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("VisibleWhen_EULAIsAccepted"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("VisibleWhen_EULANotAccepted"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ShowWarningMessage"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WarningMessage"))
    End Sub

    ''' <summary>
    ''' InitializeComponent runs first so named controls such as the tabs and buttons exist before
    ''' anything touches them; InstallationStatus starts empty rather than Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        InstallationStatus = String.Empty
        DataContext = Me
        InitializeCommands()
    End Sub

    Private Sub InitializeCommands()
        ' Both commands require a verified account and no install in progress and differ only on
        ' ShowSingleStepInstallOptions, so at most one of them can execute at a time.
        AllInOneInstallCommand = New DelegateCommand(Of Object)(AddressOf PerformAllInOneInstallation,
                                                                AddressOf CanPerformAllInOneInstallation)
        InstallIndividualComponentCommand = New DelegateCommand(Of Object)(AddressOf PerformIndividualComponentInstallation,
                                                                           AddressOf CanPerformIndividualComponentInstallation)
    End Sub

    Private Sub Button_AuthenticateAndNext_Click(sender As Object, e As RoutedEventArgs)
        ' Checks the license and a non-blank account id locally before any server call is made.
        If Not My.Settings.AcceptedEULA Then
            MsgBox("Please accept the license agreement before proceeding")
        ElseIf String.IsNullOrWhiteSpace(My.Settings.Account_ID) Then
            MsgBox("Please enter your evrinix account id before proceeding")
        Else
            AuthenticateAccount()
        End If
    End Sub

    Private Sub AuthenticateAccount()

        ' The id is trimmed before lookup; a result of zero or less leaves AccountVerified False
        ' and sends the user back to the authentication tab.
        If Not String.IsNullOrWhiteSpace(My.Settings.Account_ID) Then
            accId = Server_Comms.GetIdForAccount(My.Settings.Account_ID.Trim())

            If accId > 0 Then
                AccountVerified = True
            End If
        End If

        If Not AccountVerified Then
            MsgBox("You must authenticate using a valid account id.")
            tb_AccountID.Focus()
            tab_Auth.IsSelected = True
        Else
            tab_Install.IsSelected = True
            ' Disabling the button prevents a second authentication and a second product load.
            btnAuthNext.IsEnabled = False

            'Save account id as metadata
            If UpdateManager.EnableSelfUpdate Then
                Dim AccountMetadata As New Dictionary(Of String, String)
                AccountMetadata.Add("AccountId", CStr(accId))

                UpdateManager.SaveAccountMetadata(AccountMetadata)
            End If

            LoadAvailableProducts()
        End If
    End Sub

    Private Sub LoadAvailableProducts()
        ' Uses the accId set by AuthenticateAccount, so this must run only after a successful
        ' verification.
        Dim availableProducts As List(Of Product) = Server_Comms.GetProductsForAccount(accId)

        If availableProducts IsNot Nothing AndAlso availableProducts.Count > 0 Then
            ' Products are split on IsEvrinixProduct. The all-in-one path installs only the
            ' Evrinix list, and custom products are installed one at a time.
            EvrinixProducts = New ObservableCollection(Of Product)(availableProducts.
                                                                                  Where(Function(p) p.IsEvrinixProduct))
            CustomProducts = New ObservableCollection(Of Product)(availableProducts.
                                                                                  Where(Function(p) Not p.IsEvrinixProduct))

            If UpdateManager.EnableSelfUpdate Then
                Dim AccountMetadata As New Dictionary(Of String, String)
                ' Product names are joined with a pipe; for example products A and B are stored as
                ' "A|B".
                AccountMetadata.Add("Products", String.Join("|", availableProducts.Select(Function(x) x.Name)))
                UpdateManager.SaveAccountMetadata(AccountMetadata)
            End If
        End If
        ' Single-step mode needs at least one product and self-update off; with self-update on,
        ' products are always installed one at a time.
        ShowSingleStepInstallOptions = (availableProducts IsNot Nothing AndAlso availableProducts.Count > 0 AndAlso Not UpdateManager.EnableSelfUpdate)
        productsNotFound = availableProducts Is Nothing OrElse availableProducts.Count <= 0

        ' productsNotFound is a plain field, so both warning bindings are raised by hand.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ShowWarningMessage"))
        'Update text of the warning message
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WarningMessage"))

        ' The certificate check runs even when no products were found, and its result drives both
        ' the admin message and the all-in-one path.
        needToInstallCertificate = Not CheckCertificateExistance()
        'Show Admin message if admin permissions are not present and we still need to install certificate using exe
        ShowAdminMessage = needToInstallCertificate AndAlso Not IsAdministrator()
    End Sub

    ''' <summary>
    ''' Any exception while locating or downloading the installer is swallowed and leaves useExe
    ''' False, which falls back to manual per-product installation.
    ''' </summary>
    Private Sub PerformAllInOneInstallation(state As Object)
        InstallInProgress = True

        Dim useExe As Boolean = False

        Dim installerPath As String = ""
        If needToInstallCertificate Then
            Try
                installerPath = GetCertificateInstallerExePath()
                ' A copy beside the running assembly is preferred; a download happens only when
                ' GetCertificateInstallerExePath returns the empty string.
                If installerPath = "" Then
                    installerPath = DownloadCertificateInstaller()
                End If
                If IO.File.Exists(installerPath) Then
                    useExe = True
                End If
            Catch ex As Exception
            End Try

            If useExe Then
                ' The pipe server starts before the installer so it is already listening when the
                ' installer reports its result.
                StartPipeServer()
                StartInstallerExe(installerPath)
            Else
                EnableManualInstallation()
            End If
        Else
            ' The certificate is already present, so every product is installed straight away
            ' without elevation.
            InstallAllComponents()
        End If
    End Sub

    ''' <summary>
    ''' Example: verified, single-step and idle gives True; while any install is in progress both
    ''' this and the per-product guard return False.
    ''' </summary>
    Private Function CanPerformAllInOneInstallation(state As Object) As Boolean
        Return AccountVerified AndAlso ShowSingleStepInstallOptions AndAlso Not InstallInProgress
    End Function

    Private Function CanPerformIndividualComponentInstallation(state As Object) As Boolean
        Return AccountVerified AndAlso Not ShowSingleStepInstallOptions AndAlso Not InstallInProgress
    End Function

    Private Sub btn_LaunchExcel_Click(sender As Object, e As RoutedEventArgs) Handles btn_LaunchExcel.Click
        Try
            ' UseShellExecute lets the shell resolve the bare executable name; a start failure
            ' shows a message instead of throwing.
            Process.Start(New ProcessStartInfo() With {.FileName = "excel.exe", .UseShellExecute = True})
        Catch ex As Exception
            MsgBox("Excel could not be started")
        End Try
    End Sub

    Private Sub btnInstallationNext_Click(sender As Object, e As RoutedEventArgs) Handles btnInstallationNext.Click
        ' The last tab holds btn_LaunchExcel, whose visibility follows the install flags.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("VisibleWhen_AddinsInstalled"))
        ' Selects the last tab, which holds btn_LaunchExcel.
        MainTabControl.SelectedIndex = MainTabControl.Items.Count - 1
    End Sub

    Private Sub InstallationInfoBlock_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        ' A double-click on the info block calls ClickOnce_Local_Install.Configure, and a
        ' right-button release calls Update_IfLocalInstall.
        ClickOnce_Local_Install.Configure()
    End Sub

    Private Sub InstallationInfoBlock_MouseRightButtonUp(sender As Object, e As Input.MouseButtonEventArgs)
        ClickOnce_Local_Install.Update_IfLocalInstall()
    End Sub

    Private Sub btn_LaunchInstall_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Opens the local machine TrustedPublisher store read-only and searches by a fixed thumbprint;
    ''' passing True counts only certificates that validate, and any match means the certificate is
    ''' present.
    ''' </summary>
    Private Function CheckCertificateExistance() As Boolean
        Dim result As Boolean = False

        Dim certStore As New Security.Cryptography.X509Certificates.X509Store(
                Security.Cryptography.X509Certificates.StoreName.TrustedPublisher,
                Security.Cryptography.X509Certificates.StoreLocation.LocalMachine)

        certStore.Open(Security.Cryptography.X509Certificates.OpenFlags.ReadOnly)
        Dim foundCerts As Security.Cryptography.X509Certificates.X509Certificate2Collection = certStore.Certificates.Find(
            Security.Cryptography.X509Certificates.X509FindType.FindByThumbprint,
            "795477d260f774fe573bf34ef332be2f2b9dbc79", True)
        result = foundCerts.Count > 0

        Return result
    End Function

    ''' <summary>
    ''' Looks for the installer next to the running assembly and returns the empty string rather
    ''' than Nothing when it is missing, which PerformAllInOneInstallation tests for.
    ''' </summary>
    Private Function GetCertificateInstallerExePath() As String
        Dim exeFolder As String = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
        Dim result As String = IO.Path.Combine(exeFolder, "Evrinix_Certificate_Installer.exe")

        If Not IO.File.Exists(result) Then
            result = ""
        End If

        Return result
    End Function

    ''' <summary>
    ''' The runas verb needs shell execute and makes Windows prompt for elevation; WaitForExit
    ''' blocks the calling thread until the installer ends. If the user declines elevation or the
    ''' start fails, the exception path switches to manual installation.
    ''' </summary>
    Private Sub StartInstallerExe(exePath As String)
        Try
            Dim startInfo As New ProcessStartInfo() With {
                .FileName = exePath,
                .Verb = "runas", ' This sets the verb to "runas" which indicates that the process should be run as an administrator
                .UseShellExecute = True
            }

            Dim installerProcess As Process = Process.Start(startInfo)
            installerProcess.EnableRaisingEvents = True

            installerProcess.WaitForExit()
        Catch ex As Exception

            EnableManualInstallation()
        End Try
    End Sub

    ''' <summary>
    ''' The server stream is created on a thread-pool task and the read loop is handed to
    ''' PipeServerCallback asynchronously, so this returns at once and StartInstallerExe can follow.
    ''' </summary>
    Private Sub StartPipeServer()

        'Start pipe as another task before starting exe
        Task.Run(Sub()
                     Dim stopLoop As Boolean = False

                     ' An inbound-only pipe with a fixed name; the installer must connect to the
                     ' same name to report its result.
                     Dim server As New NamedPipeServerStream("docmopipe", PipeDirection.In)

                     Dim callback As New Action(Of NamedPipeServerStream)(AddressOf PipeServerCallback)
                     callback.BeginInvoke(server, Nothing, Nothing)
                 End Sub)
    End Sub

    ''' <summary>
    ''' Accepts one connection at a time and reads one line from each. Only the exact strings
    ''' CertificateInstalled and CertificateInstallFailed end the loop; any other line disconnects
    ''' and waits for the next client. Both follow-up methods marshal to the UI dispatcher, since
    ''' this runs off the UI thread.
    ''' </summary>
    Private Sub PipeServerCallback(server As NamedPipeServerStream)

        'Wait while exe does the certificate installation
        While True
            server.WaitForConnection()

            Dim reader As New IO.StreamReader(server)

            Dim response As String = reader.ReadLine()

            ' Disconnect must come before WaitForConnection can be called again on the same server
            ' stream.
            server.Disconnect()

            If response = "CertificateInstalled" Then
                'Install all components
                InstallAllComponents()
                Exit While
            ElseIf response = "CertificateInstallFailed" Then
                'Enable manual installation for each component
                EnableManualInstallation()
                Exit While
            End If
        End While
        server.Dispose()
    End Sub

    ''' <summary>
    ''' Downloads into a fixed file in the temp folder, extracts it into that same folder, and
    ''' returns the installer path only if extraction produced it; otherwise the empty string leaves
    ''' PerformAllInOneInstallation on the manual path.
    ''' </summary>
    Private Function DownloadCertificateInstaller() As String
        'download installer itself
        Dim TempFilePath As String = IO.Path.Combine(IO.Path.GetTempPath, "EvrinixCertificateInstaller.zip")
        Dim TempFolderPath As String = IO.Path.GetDirectoryName(TempFilePath)
        Dim resultPath As String = ""

        Using client As New HttpClient()
            Using download As Task(Of IO.Stream) = client.GetStreamAsync("https://downloads.example/core/addin-word.vsto")
                Using downloadedFileStream As New IO.FileStream(TempFilePath, IO.FileMode.OpenOrCreate)
                    ' Result blocks until the response stream is available, and the whole stream
                    ' is copied before the file is closed and tested.
                    download.Result.CopyTo(downloadedFileStream)
                End Using
            End Using
        End Using

        If (IO.File.Exists(TempFilePath)) Then
            'unzip innards
            ZipFile.ExtractToDirectory(TempFilePath, TempFolderPath)

            If IO.File.Exists(IO.Path.Combine(TempFolderPath, "Evrinix_Certificate_Installer.exe")) Then
                resultPath = IO.Path.Combine(TempFolderPath, "Evrinix_Certificate_Installer.exe")
            End If
        End If

        Return resultPath
    End Function

    ''' <summary>
    ''' Dispatcher.Invoke lets this be called from the pipe thread or the UI thread. Clearing
    ''' ShowSingleStepInstallOptions enables the per-product command and shows the per-product
    ''' sections, while InstallInProgress False releases the commands.
    ''' </summary>
    Private Sub EnableManualInstallation()
        Application.Current.Dispatcher.Invoke(Sub()
                                                  InstallInProgress = False
                                                  AllInOneInstallSuccessful = False
                                                  ShowSingleStepInstallOptions = False
                                              End Sub)
    End Sub

    ''' <summary>
    ''' Looks for a fixed SID string among the claims of the current Windows identity; any matching
    ''' claim counts as administrator.
    ''' </summary>
    Private Function IsAdministrator() As Boolean
        Dim result As Boolean = False

        Dim currentPrincipal As New Security.Principal.WindowsPrincipal(Security.Principal.WindowsIdentity.GetCurrent())
        Dim admin = currentPrincipal.Claims.FirstOrDefault(Function(c) c.Value = "S-1-5-32-544")
        result = admin IsNot Nothing

        Return result
    End Function

    ''' <summary>
    ''' Dispatches on the trimmed, lower-cased name, so " Excel Addin " matches "excel addin"; any
    ''' other name returns False without a message. With self-update on, the latest package is
    ''' downloaded and the first returned file installed; an empty list throws, which the catch
    ''' turns into a message and a False result. Each install flag in My.Settings is set only after
    ''' its install call returns.
    ''' </summary>
    Private Function InstallProduct(targetProduct As Product, silent As Boolean) As Boolean
        Dim success As Boolean = False

        Try
            If targetProduct.Name.Trim().ToLower() = "excel addin" Then

                If UpdateManager.EnableSelfUpdate Then
                    Dim updateFiles As List(Of String) = UpdateManager.DownloadLatestUpdates(
                                New List(Of String)({"Core"}))

                    If updateFiles.Count > 0 Then
                        VSTO_Installation.Install_Excel(updateFiles.First(), silent)
                    Else
                        Throw New Exception("No installable version could be downloaded.")
                    End If
                Else
                    VSTO_Installation.Install_Excel(Nothing, silent)
                End If
                success = True
                My.Settings.Installed_Excel = True

            ElseIf targetProduct.Name.Trim().ToLower() = "word addin" Then

                If UpdateManager.EnableSelfUpdate Then
                    Dim updateFiles As List(Of String) = UpdateManager.DownloadLatestUpdates(
                                New List(Of String)({"Word"}))

                    If updateFiles.Count > 0 Then
                        VSTO_Installation.Install_Word(updateFiles.First(), silent)
                    Else
                        Throw New Exception("No installable version could be downloaded.")
                    End If
                Else
                    VSTO_Installation.Install_Word(Nothing, silent)
                End If
                success = True
                My.Settings.Installed_Word = True

            ElseIf targetProduct.Name.Trim().ToLower() = "shell fpc" Then
                If UpdateManager.EnableSelfUpdate Then
                    Dim updateFiles As List(Of String) = UpdateManager.DownloadLatestUpdatesForShellFpc()

                    If updateFiles.Count > 0 Then
                        VSTO_Installation.Install_ShellFpc(updateFiles.First(), silent)
                    Else
                        Throw New Exception("No installable version could be downloaded.")
                    End If
                Else
                    VSTO_Installation.Install_ShellFpc(Nothing, silent)
                End If
                success = True
                My.Settings.Installed_ShellFpc = True

            End If
        Catch ex As Exception
            MsgBox("Installation failed for " & targetProduct.Name)
        End Try

        Return success
    End Function

    ''' <summary>
    ''' state is the Product passed as the command parameter. The 100 ms delay yields to the
    ''' dispatcher so the status text renders before the install runs on the UI thread; the install
    ''' result is ignored and btnInstallationNext is enabled either way.
    ''' </summary>
    Private Async Sub PerformIndividualComponentInstallation(state As Object)
        Dim selectedProduct As Product = state

        InstallationStatus = "Installing " & selectedProduct.Name & "..."
        Await Task.Delay(100)
        If selectedProduct IsNot Nothing Then
            InstallProduct(selectedProduct, False)
            InstallationStatus = String.Empty
            btnInstallationNext.IsEnabled = True
        End If
    End Sub

    Private Sub InstallAllComponents()
        ' Runs on the UI dispatcher so it can be called from the pipe thread; Invoke returns once
        ' the Async Sub reaches its first Await, so the caller does not wait for the installs to
        ' finish.
        Application.Current.Dispatcher.Invoke(Async Sub()
                                                  InstallationStatus = "Installing components..."
                                                  Await Task.Delay(100)

                                                  Dim allProductsInstalledSilently As Boolean = True

                                                  For Each currentProduct In EvrinixProducts
                                                      ' Each product installs silently; AndAlso
                                                      ' short-circuits, so once a product returns False
                                                      ' the later products are not attempted.
                                                      allProductsInstalledSilently = allProductsInstalledSilently AndAlso InstallProduct(currentProduct, True)
                                                  Next

                                                  InstallInProgress = False
                                                  InstallationStatus = String.Empty
                                                  btnInstallationNext.IsEnabled = True
                                                  ' On failure no summary is shown here; the only
                                                  ' message is the one InstallProduct shows for the
                                                  ' failed product.
                                                  If allProductsInstalledSilently Then
                                                      MsgBox("Successfully installed all components!")
                                                  End If
                                              End Sub)
    End Sub
End Class
