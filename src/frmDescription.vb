''' <summary>
''' Shows the web page at Path in an embedded browser and is hidden rather than destroyed when
''' closed, so the same instance can be shown again. On first Load it starts a background worker
''' that sends the navigation back to the browser's thread, and it centres the close button in the
''' bottom panel. Later resizes re-centre the button. Each finished page puts its title into the
''' window caption. Path must be set before Load or SetNavigation runs, because the navigation reads
''' strPath at that moment.
''' </summary>
Public Class frmDescription
    Dim strPath As String
    Private bLoaded As Boolean

    Public Property Path() As String
        Get
            Return strPath
        End Get
        Set(ByVal value As String)
            strPath = value
        End Set
    End Property

    Private Sub SetPositions()
        Try
            ' The Double results are converted to Integer, so a panel 300 wide and a button 80
            ' wide give Left = 150 - 40 = 110.
            btnClose.Left = (pnlButtom.Width / 2) - (btnClose.Width / 2)
            btnClose.Top = (pnlButtom.Height / 2) - (btnClose.Height / 2)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub SetNavigation()
        Try
            ' If the worker is still busy, RunWorkerAsync throws, and that exception is swallowed
            ' here.
            bgLoadPages.RunWorkerAsync()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmDescription_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cancelling the close and hiding keeps the instance, Path and loaded page for the next
        ' Show.
        e.Cancel = True
        Me.Hide()
    End Sub

    Private Sub frmDescription_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If Not bLoaded Then
                SetNavigation()
                SetPositions()
            End If
        Catch ex As Exception

        Finally
            ' This is set even when loading fails, so Resize repositions the button only after the
            ' first Load has run.
            bLoaded = True
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub frmDescription_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If bLoaded Then Call SetPositions()
    End Sub

    Private Sub wbrDescription_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles wbrDescription.DocumentCompleted
        Try
            Dim oWb As WebBrowser = CType(sender, WebBrowser)
            Dim oHd As HtmlDocument = oWb.Document
            Me.Text = " [ Portfolio SET Description ] - " & oHd.Title
        Catch ex As Exception

        End Try
    End Sub

    Dim WithEvents bgLoadPages As New System.ComponentModel.BackgroundWorker
    Private Sub bgLoadPages_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgLoadPages.DoWork
        Try
            ' The browser is used on its own UI thread.
            wbrDescription.Invoke(New MethodInvoker(Sub() wbrDescription.Navigate(strPath)))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub bgLoadPages_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgLoadPages.RunWorkerCompleted
        Try
            ' The worker is disposed once its single navigation has finished.
            CType(sender, System.ComponentModel.BackgroundWorker).Dispose()
        Catch ex As Exception

        End Try
    End Sub
End Class
