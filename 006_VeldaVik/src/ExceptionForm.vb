' Reports an unexpected exception to the user and lets them either quit or continue.
' DisplayException stores the exception, then logs it to the trace when tracing is on or saves it
' otherwise. In CLI mode it only prints the message; otherwise it shows this form as a modal
' dialog, where the Activated handler fills the labels from the stored exception.
' OnThreadException can be attached as a thread-exception handler so that it routes into the same
' path.
Option Compare Text

Imports System.Threading

Public Class ExceptionForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Must be set before the form is shown, because the Activated handler reads its Message and
    ''' ToString.
    ''' </summary>
    Private Exception As Exception


    Public Sub New()
        MyBase.New()

        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()

    End Sub

    Public Sub OnThreadException(ByVal sender As Object, ByVal t As ThreadExceptionEventArgs)
        DisplayException(t.Exception)
    End Sub

    Public Sub DisplayException(ByVal e As Exception)
        Exception = e
        If Main.TraceFlag.Level <> TraceLevel.Off Then
            Util.MyTrace(TraceFlags.ERROR, Exception.ToString)
        Else
            Util.SaveException(Exception)
        End If

        If Main.CLIMode Then
            Console.WriteLine(e.Message)
        Else
            ' Any result other than Abort, including closing the window, is treated as Continue.
            If MyBase.ShowDialog() = DialogResult.Abort Then
                Util.MyTrace(TraceFlags.COMMAND, "Quit")
                Application.Exit()
            Else
                If Main.MainForm.Splash IsNot Nothing Then Main.MainForm.Splash.Timer.Start()
                Util.MyTrace(TraceFlags.COMMAND, "Continue")
            End If
        End If
    End Sub




    Private Sub ExceptionForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Util.MyTrace(TraceFlags.COMMAND, "")
        Me.Icon = Main.MainForm.Icon
    End Sub

    ''' <summary>
    ''' Runs on every activation, not only the first, so switching back to the dialog hides the
    ''' details again and rebuilds the texts.
    ''' </summary>
    Private Sub ExceptionForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        ' 230 is the collapsed height without the detail box; ButtonDetails switches between this
        ' and 400.
        MyBase.Height = 230
        ExceptionDetailBox.Visible = False

        MyBase.Text = Application.ProductName + " - Exception"

        HeaderLabel.Text = "An unexpected error has occurred in " + Util.AssemblyTitle(True) + "." + vbCrLf
        HeaderLabel.Text += "If you click Continue, the program will ignore this error and attempt to continue. The program may or may not function correctly." + vbCrLf + vbCrLf
        HeaderLabel.Text += "If you click Quit, the program will terminate immediately. Unsaved data will be lost."

        ExceptionLabel.Text = Exception.Message
        ExceptionDetailBox.Text = Exception.ToString()
    End Sub

    Private Sub ButtonDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDetails.Click
        If ExceptionDetailBox.Visible Then
            ExceptionDetailBox.Visible = False
            MyBase.Height = 230
        Else
            ExceptionDetailBox.Visible = True
            MyBase.Height = 400
        End If
    End Sub
End Class
