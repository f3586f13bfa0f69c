Imports TELDEDOR.HostTools.Common.Util
Imports TELDEDOR.HostTools.Common.Transport
Imports TELDEDOR.HostTools.Common.Dialogs
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Public Class Testdialog

    'Required to obtain a handle to the system menu
    Private Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As Integer, ByVal bRevert As Boolean) As Integer
    <DllImport("user32", EntryPoint:="AppendMenuA", CharSet:=CharSet.Ansi)> _
    Private Shared Function AppendMenu(ByVal hMenu As Integer, ByVal wFlags As Integer, _
                                                                          ByVal wIDNewItem As Integer, ByVal lpNewItem As String) As Integer
    End Function

    Private Const MF_SEPARATOR As Integer = &H800
    Private Const WM_SYSCOMMAND As Integer = &H112
    ''' <summary>
    ''' This command ID must match the Case in WndProc, or choosing About from the system menu does
    ''' nothing.
    ''' </summary>
    Private Const IDM_ABOUT As Integer = 1000
    Private Const IDS_ABOUT As String = "About DRANEBEX10xxTest..."

    'This runs the application().
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(My.Forms.Testdialog)
    End Sub

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Hold the context menu for the control on the form
    ReadOnly mContextMenu As New ContextMenu()
    ''' <summary>
    ''' The same settings object supplies the Transport and decides the title mode.
    ''' </summary>
    ReadOnly mConnectionSettings As New ConnectionSettings()
    Private Sub menuAbout_Click(ByVal sender As Object, ByVal e As EventArgs)
        Using dlg As New AboutDialog
            dlg.ShowDialog()
        End Using
    End Sub

    Private Sub uEnergyTestControl1_ButtonCloseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles uEnergyTestControl1.ButtonCloseClick
        Me.Close()
    End Sub

    Private Sub uEnergyTestControl1_ConnectionAttempt(ByVal sender As Object, ByVal e As EventArgs) Handles uEnergyTestControl1.ConnectionAttempt

        ' The title shows which mode the chosen connection settings select.
        If (mConnectionSettings.TesterIfEnabled) Then
            Me.Text = Common.Util.AssemblyInfo.Title() & " - Tester Interface Mode"

        Else
            Me.Text = Common.Util.AssemblyInfo.Title() & " - Test Command Mode"
        End If
    End Sub

#Region "Specific windows icons, close button behaviour (Tester dialog Form specific)"

    'Respond to a startup attempt.  Required to check the startup status of the 
    'ultraEnergy test driver.
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Dim errInfo As String = ""
        If (uEnergyTestControl.IsDllValid(errInfo)) Then
            'If there is no error, load the context menu for adding and removing panels.
            Me.ContextMenu = Me.mContextMenu
            'Load the about window for Testdialog.  
            Me.ContextMenu.MenuItems.Add(IDS_ABOUT)
            ' Index 0 is the About item because it is the first item added to this menu. Adding
            ' items earlier would change which item gets this handler.
            AddHandler Me.ContextMenu.MenuItems(0).Click, AddressOf menuAbout_Click

            'Grab the handle to the system menu, and write the menu items to append
            'to the drop down menu on the tabs.
            Dim hMenu As Integer = GetSystemMenu(Me.Handle.ToInt32, False)
            ' This appends a separator and then the About entry to the window's system menu. Its
            ' command ID is IDM_ABOUT, which WndProc matches.
            AppendMenu(hMenu, MF_SEPARATOR, 0, Nothing)
            AppendMenu(hMenu, 0, IDM_ABOUT, IDS_ABOUT)

            'Set the default helpfile path (do as far as possible 
            Me.uEnergyTestControl1.HelpFilePath = Application.StartupPath & "\help\BradeRel.chm"
        Else
            'The test driver failed to load, the cause needs reporting.
            errInfo = String.Format("Program cannot continue{0}{0}{1}", vbCrLf, errInfo)
            MsgBox(errInfo, MsgBoxStyle.Critical)
            End 'Stop the program at this point as the test driver has not been enumerated.
        End If

        MyBase.OnLoad(e)
    End Sub

    'Setup the transport for testcommand
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        ' The connection dialog is shown after the form appears. Cancelling ends the program, so
        ' the Transport is assigned only after an OK.
        If (mConnectionSettings.ShowDialog() <> System.Windows.Forms.DialogResult.OK) Then
            End 'Stop the program at this point as the user has decided to quit the program.
        End If

        Me.uEnergyTestControl1.Transport = mConnectionSettings
        MyBase.OnShown(e)
    End Sub

    'When Form.Close is called, the confirmation is handled, verifying the user wishes to
    'close an active form.
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        ' The user is only warned while the tester interface exists and is not idle.
        If (uEnergyTestControl1.TesterIf IsNot Nothing AndAlso _
                uEnergyTestControl1.TesterIf.Status <> UetTesterInterface.TestStatus.IDLE) Then

            Dim result As DialogResult = MessageBox.Show("Tester driven tests are in progress. Closing now may cause the test equipment to report errors." & vbCrLf & " Continue?", _
                                                         "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
            If result <> Windows.Forms.DialogResult.Yes Then
                e.Cancel = True
            End If
        End If

        ' When the close is cancelled, nothing is shut down and the base OnClosing is skipped. The
        ' tester is closed before the control.
        If Not e.Cancel Then
            'Close the tester if in operation
            If (uEnergyTestControl1.TesterIf IsNot Nothing) Then
                uEnergyTestControl1.TesterIf.Close()
            End If

            uEnergyTestControl1.Close()

            MyBase.OnClosing(e)
        End If
    End Sub

    'This overrides the wndProc function to handle clicking the about button on the dropdown
    'menu.
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' The base handles the message first. The About command is then picked out by its ID in
        ' wParam.
        MyBase.WndProc(m)

        If (m.Msg = WM_SYSCOMMAND) Then
            Dim wParam As System.IntPtr = m.WParam
            Select Case wParam.ToInt32
                Case IDM_ABOUT
                    menuAbout_Click(Me, System.EventArgs.Empty)
            End Select
        End If
    End Sub
#End Region

End Class
