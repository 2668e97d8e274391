Namespace My

    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        ''' <summary>
        ''' The caller's command line, in this order: the switch (e.g. /partpreview), the manufacturer,
        ''' the catalog and the part number. Missing arguments leave them empty.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            Dim args As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Me.CommandLineArgs
            Dim form As New Global.pmsymreq.frm_Main
            If args.Count > 0 Then form.commandSwitch = args(0)
            If args.Count > 1 Then form.txtMFG.Text = args(1)
            If args.Count > 2 Then form.txtCAT.Text = args(2)
            If args.Count > 3 Then form.txtPN.Text = args(3)
            Me.MainForm = form
        End Sub
    End Class

End Namespace
