' Splash form that shows product details from the assembly and then drives startup one step per
' timer tick: license check, loading settings, opening the database when a password is set, and
' registration. Each tick runs the first unfinished step, records it in the shared Boolean flags
' and re-arms the timer, so the steps always run in that order. When no step remains, the form
' closes. The Closed handler then either starts the main form or exits the application, depending
' on the flags.
Option Compare Text
Option Explicit On 
Option Strict On

Imports System

Public Class Splash
    Inherits System.Windows.Forms.Form
    Public MainForm As MainForm 'MainFrm waits for splash to display

    Dim SettingsOK As Boolean
    Dim LicenseOK As Boolean
    Dim SettingsLoaded As Boolean
    Dim LicenseChecked As Boolean
    Dim PasswordOK As Boolean
    Dim RegistrationOK As Boolean

#Region "New"
    Public Sub New()
        MyBase.New()

        'Windows Form Designer
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
#End Region

#Region "Splash_Load"

    Private Sub Splash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MyTrace(TraceLevel.Info, "")
        Me.Icon = Main.MainForm.Icon
        PictureBox.Image = Image.FromStream(Main.JPGStream)
        Me.Text = Application.ProductName & " " & AssemblyInfoVersion()
        MyProductName.Text = AssemblyTitle(False)
        MyProductVersion.Text = "Version " & AssemblyInfoVersion()
        ' The first character of vbCrLf is a carriage return, so this keeps only the first line of
        ' the description.
        MyDescription.Text = AssemblyDescription().Split(CChar(vbCrLf))(0)
        MyCopyRight.Text = AssemblyCopyRight(False).Replace(AssemblyCompany() & ",", "")
        MyCopyRight.Text = MyCopyRight.Text.Replace(AssemblyCompany() & ".", "")
        MyCompanyName.Text = AssemblyCompany()
        Timer.Enabled = True 'This timer calls the open form
    End Sub

#End Region

#Region "Timer_Tick"

    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        MyTrace(TraceLevel.Info, "")
        '----------------------------------
        'Init for next timer, but disable
        Me.TopMost = False
        ' The timer stays off unless a branch below turns it back on, so only one step runs per
        ' tick.
        Timer.Enabled = False
        '----------------------------------

        If Not LicenseChecked Then
            DisplayStatus("Checking License...")
            LicenseChecked = True
            LicenseOK = True
            Timer.Enabled = True
        ElseIf LicenseOK And Not SettingsLoaded Then
            DisplayStatus("Loading Settings...")
            SettingsLoaded = True
            SettingsOK = Main.LoadSettings()
            Timer.Enabled = True
        ElseIf SettingsOK And Not PasswordOK And PTPPassword.Length <> 0 Then
            DisplayStatus("Checking Password...")
            Me.MainForm.Splash.LoadStatus.Refresh()
            OpenDataBase(PTPPassword)
            PasswordOK = True
            Timer.Enabled = True
        Else
            ' An empty password counts as passed without opening the database.
            If SettingsOK And Not PasswordOK And PTPPassword.Length = 0 Then
                PasswordOK = True
            End If
            If PasswordOK And Not RegistrationOK Then
                ' A status of 0 opens the register dialog before closing.
                If RegistrationStatus() = 0 Then
                    DisplayStatus("Registering as a Demonstration...")
                    Me.MainForm.Splash.LoadStatus.Refresh()
                    Main.MainForm.HelpMenuRegister_Click(Nothing, Nothing)
                End If
                RegistrationOK = True
            End If
            Me.Close()
        End If
    End Sub

#End Region

#Region "Splash_Closed"

    Private Sub Splash_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        MyTrace(TraceLevel.Info, "")
        Me.Visible = False
        ' If any flag is false, the application exits. For example, when LoadSettings returns
        ' False, the next tick closes the form with PasswordOK and RegistrationOK still false.
        If LicenseOK And SettingsOK And PasswordOK And RegistrationOK Then
            Me.MainForm.Init()
        Else
            Application.Exit()
        End If

    End Sub

#End Region

#Region "DisplayStatus"
    Private Sub DisplayStatus(Optional ByVal Msg As String = "")
        MyTrace(TraceLevel.Info, Msg)
        LoadStatus.Text = Msg
    End Sub
#End Region

End Class
