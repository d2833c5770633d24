''' <summary>
''' Shows an embedded HTML page in a web browser control, either a free-edition notice or a purchase
''' page, and offers a buy button that opens a licence web address in the default browser. In free
''' mode the close button reads Continue and stays disabled until the timer's first tick, so
''' FreeEdition must be set before the form loads.
''' </summary>
Public Class PurchaseForm

    Public FreeEdition As Boolean

    '****************************************************************
    Private Sub PurchaseForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim SR As IO.StreamReader
        Dim Stream As IO.Stream

        MyTrace(TraceLevel.Info, "")
        Me.Text = AssemblyTitle(True) & " " & Me.Text
        Me.Icon = Main.MainForm.Icon
        If FreeEdition Then
            CancelButton.Text = "&Continue"
            CancelButton.Enabled = False
            ContinueTimer.Start()
            ' Resource names must match the embedded file names exactly, because a missing
            ' resource gives no stream for the StreamReader below.
            Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("VeldaVik.Free.htm")
        Else
            Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("VeldaVik.Purchase.htm")
        End If
        SR = New IO.StreamReader(Stream)
        ' Setting DocumentText renders the HTML string directly, without a file on disk.
        Me.WebBrowser.DocumentText = ReplaceParms(SR.ReadToEnd, Nothing, Nothing)

    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.Close()
    End Sub

    Private Sub BuyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BuyButton.Click
        Dim PinfO As New ProcessStartInfo

        MyTrace(TraceLevel.Info, "")
        ' The user's ID is appended as the "id" query parameter of the licence address.
        PinfO.FileName = DistribWebLicense & "?id=" & OwnerContact.UserID
        PinfO.ErrorDialog = True
        ' Shell execution lets Windows open the address with the default browser. ErrorDialog
        ' shows a system error dialog if it cannot start.
        PinfO.UseShellExecute = True
        ' Only the address length is traced, not the address itself.
        MyTrace(TraceLevel.Verbose, PinfO.FileName.Length.ToString)
        Process.Start(PinfO)
        Me.Close()
    End Sub

    Private Sub WebBrowser_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser.DocumentCompleted

    End Sub

    Private Sub WebBrowser_Navigating(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles WebBrowser.Navigating

    End Sub

    Private Sub ContinueTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContinueTimer.Tick
        ' Stopping on the first tick makes the delay fire only once.
        ContinueTimer.Stop()
        CancelButton.Enabled = True
    End Sub
End Class
