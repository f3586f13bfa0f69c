Imports System.Runtime.InteropServices
Imports System.ComponentModel

Public Class BlueTest3App
    ' This declaration is required in order to get access
    ' to the System menu of the application itself.
    Private Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As Integer, ByVal bRevert As Boolean) As Integer
    ' This declaration is required (and is thereafter utilized
    ' as a free function) to add additional items to the System
    ' menu of the application.
    <DllImport("user32", EntryPoint:="AppendMenuA", CharSet:=CharSet.Ansi)> _
    Private Shared Function AppendMenu(ByVal hMenu As Integer, _
    ByVal wFlags As Integer, _
    ByVal wIDNewItem As Integer, _
    ByVal lpNewItem As String) As Integer
    End Function

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(My.Forms.BlueTest3App)
    End Sub
    Private Const MF_SEPARATOR As Integer = &H800%, WM_SYSCOMMAND As Integer = &H112%
    Private Const IDM_ABOUT As Integer = 1000
    Private Const IDS_ABOUT As String = "About BlueTest3..."

    Private Sub menuAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Using aboutDialog As New Common.Dialogs.AboutDialog
            aboutDialog.ShowDialog()
        End Using
    End Sub

    Private Sub BlueTest3Control1_ButtonCloseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BlueTest3Control1.ButtonCloseClick
        Me.Close()
    End Sub

    Private ReadOnly mContextMenu As ContextMenu = New ContextMenu
    Private ReadOnly mTransportDialog As New Common.Transport.TransportDialog

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Dim errorMessage As String = ""
        ' IsDllValid puts the reason for failure in errorMessage. End stops the process at once,
        ' so none of the menu setup below runs.
        If Not BlueTest3Control.IsDllValid(errorMessage) Then
            ' The message reads "Program cannot continue", then a blank line, then the reason.
            errorMessage = String.Format("Program cannot continue{0}{0}{1}", vbCrLf, errorMessage)
            MsgBox(errorMessage, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly)
            End
        End If
        'attach the context menu
        Me.ContextMenu = mContextMenu
        'add the About menu item
        Me.ContextMenu.MenuItems.Add(BlueTest3App.IDS_ABOUT)
        'hook up the Click event
        AddHandler Me.ContextMenu.MenuItems(0).Click, AddressOf Me.menuAbout_Click
        ' Get the system menu
        Dim hSysMenu As Integer = GetSystemMenu(Me.Handle.ToInt32, False)
        ' Add a separator before adding our custom item
        AppendMenu(hSysMenu, BlueTest3App.MF_SEPARATOR, 0, Nothing)
        ' Flags of 0 append a plain text item. IDM_ABOUT is the ID that WndProc checks for.
        AppendMenu(hSysMenu, 0, BlueTest3App.IDM_ABOUT, BlueTest3App.IDS_ABOUT)
        ' The help file is looked up in a help folder next to the executable.
        Me.BlueTest3Control1.HelpFilePath = Application.StartupPath & "\help\bluetest3.chm"
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        'set transport
        With mTransportDialog
            .ApplicationName = Me.Text
            .TransportTypesAllowed = Common.Transport.TransportTypes.All
            ' Cancelling the connection choice ends the program, so the panel only ever gets a
            ' transport the user accepted.
            If .ShowDialog <> DialogResult.OK Then
                End
            End If
        End With
        Me.BlueTest3Control1.Transport = mTransportDialog
        MyBase.OnShown(e)
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Me.BlueTest3Control1.Close()
        MyBase.OnClosing(e)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        MyBase.WndProc(m)
        If m.Msg = WM_SYSCOMMAND Then
            ' The system menu reports its item clicks as WM_SYSCOMMAND with the item ID in wParam,
            ' so this ID must match the one appended in OnLoad.
            If m.WParam.ToInt32 = IDM_ABOUT Then
                menuAbout_Click(Me, EventArgs.Empty)
            End If
        End If
    End Sub
End Class
