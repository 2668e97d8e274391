' The form reads one machine-wide pointer file and the user's registry, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit builds a new instance of this class for each test, so every test gets its own temp folder
''' and a freshly written pointer file, and Dispose puts the machine-wide pointer back after each
''' one.
''' </summary>
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' This absolute path is shared by the whole machine, which is why the constructor saves
    ''' whatever is already there before overwriting it.
    ''' </summary>
    Const Pointer As String = "/usr/share/LanleVel/PSSymbolsPointer.ini"
    Const Service As String = "www.symbolservice.example/scripts/"
    ''' <summary>
    ''' The "N" format gives 32 hex digits with no hyphens, so each instance's folder name is
    ''' unique.
    ''' </summary>
    ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "pmsymreq-test-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Stays Nothing when no pointer file existed before the test; Dispose relies on that to delete
    ''' the file rather than rewrite it.
    ''' </summary>
    ReadOnly oldPointer As String

    ''' <summary>
    ''' The pointer file leads to this test's own PSSymbolsInstalled.ini: HAW is as new as the
    ''' stand-in's date, so loading it raises no update warning.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(folder)
        Directory.CreateDirectory(Path.GetDirectoryName(Pointer))
        If File.Exists(Pointer) Then oldPointer = File.ReadAllText(Pointer)
        File.WriteAllText(Pointer, "[PSCatalogsInstalledINI]" & vbCrLf & "PATH=" & folder & "\" & vbCrLf)
        ' ACM's Date of 10/01/2026 is older than the 11/20/2026 the service returns for ACM, so
        ' ACM triggers the warning. HAW's 06/01/2026 raises none.
        File.WriteAllText(Path.Combine(folder, "PSSymbolsInstalled.ini"),
            "[Installed Manufacturers]" & vbCrLf & "NUMENTRIES=2" & vbCrLf & "1=Acme Seating" & vbCrLf & "2=Hawthorn Casegoods" & vbCrLf &
            "[Acme Seating]" & vbCrLf & "MFG=ACM" & vbCrLf & "Date=10/01/2026" & vbCrLf &
            "[Hawthorn Casegoods]" & vbCrLf & "MFG=HAW" & vbCrLf & "Date=06/01/2026" & vbCrLf)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The earlier pointer contents are restored exactly, or the file is removed if there was
        ' none, so running the tests leaves the machine's pointer as it was.
        If oldPointer Is Nothing Then File.Delete(Pointer) Else File.WriteAllText(Pointer, oldPointer)
        ' The recursive delete also removes the installed-symbols INI written into the folder.
        Directory.Delete(folder, True)
    End Sub

    Private Shared Sub WaitForUpdateCheck(ByVal form As frm_Main)
        ' IsBusy clears only after the worker's completion, posted back to this thread, has been
        ' handled, so the wait must keep pumping messages.
        WaitUntil(Function() Not form.BackgroundWorker1.IsBusy)
    End Sub

    ''' <summary>Handles this thread's messages until done holds, for 30 seconds at most.</summary>
    Private Shared Sub WaitUntil(ByVal done As Func(Of Boolean))
        ' With the 30-second cap, a check that never finishes makes the loop stop and the
        ' assertions fail, rather than hanging the run.
        Dim until As Date = Now.AddSeconds(30)
        While Not done() AndAlso Now < until
            ' DoEvents lets this thread handle the form's load, timer ticks and the worker's
            ' completion while the test waits.
            Application.DoEvents()
        End While
    End Sub

    <Fact>
    Public Sub PartPreviewLoadsContactManufacturerAndInstalledDate()
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\LanleVel\Registration")
            key.SetValue("First Name", "Ann")
            key.SetValue("Last Name", "Lee")
            key.SetValue("Company Name", "Lee Interiors")
            key.SetValue("Email Address", "ann@lee.example")
        End Using
        Using form As New frm_Main
            ' Both values are set before Show, so the form's load already sees the part-preview
            ' switch and the manufacturer code.
            form.commandSwitch = "/partpreview"
            form.txtMFG.Text = "HAW"

            form.Show()
            WaitForUpdateCheck(form)

            Assert.Equal("Ann", form.txtFirstName.Text)
            Assert.Equal("Lee", form.txtLastName.Text)
            Assert.Equal("Lee Interiors", form.txtCompany.Text)
            Assert.Equal("ann@lee.example", form.txtEmail.Text)
            ' The code HAW is replaced by the name of the section whose MFG is HAW, and txtDate
            ' gets that section's Date.
            Assert.Equal("Hawthorn Casegoods", form.txtMFG.Text)
            Assert.Equal("06/01/2026", form.txtDate.Text)
        End Using
    End Sub

    ''' <summary>
    ''' ACM's installed symbols are older than the stand-in's date, so a warning owned by a TopMost
    ''' form comes up. It must belong to the form's own thread. A timer of this thread closes it.
    ''' </summary>
    <Fact>
    Public Sub OutOfDateSymbolsAreWarnedOnTheFormsThread()
        Dim warnings As Integer = 0
        Using closer As New Timer With {.Interval = 100}, form As New frm_Main
            AddHandler closer.Tick, Sub()
                                        ' ToArray takes a snapshot first, because closing a form
                                        ' changes Application.OpenForms during the loop.
                                        For Each box As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                            ' Only a form owned by a TopMost form counts as the
                                            ' warning. The main form itself has no owner and is
                                            ' skipped.
                                            If box.Owner IsNot Nothing AndAlso box.Owner.TopMost Then
                                                ' InvokeRequired is false only for a box created on
                                                ' this test thread. A box from another thread is
                                                ' still closed but not counted, so the assertion of
                                                ' 1 would then fail.
                                                If Not box.InvokeRequired Then warnings += 1
                                                box.Invoke(New MethodInvoker(AddressOf box.Close))
                                            End If
                                        Next
                                    End Sub
            closer.Start()
            form.commandSwitch = "/partpreview"
            form.txtMFG.Text = "ACM"

            form.Show()
            ' The wait returns once the first warning is counted, or after 30 seconds with none
            ' counted.
            WaitUntil(Function() warnings > 0)
        End Using

        Assert.Equal(1, warnings)
    End Sub

    <Fact>
    Public Sub UpdateCheckGetsTheServiceDateAndFindsTheInstalledSymbolsOlder()
        Dim webdate As String = frm_Main.getPHP("http://" & Service & "PMSymGetDate.php?a=ACM")

        Assert.Equal("11/20/2026", webdate)
        Using form As New frm_Main
            ' 10/01/2026 is earlier than the service's 11/20/2026, so the installed symbols need
            ' an update.
            Assert.Equal("UPDATE REQUIRED", form.CompareDates("10/01/2026", webdate))
        End Using
    End Sub

    <Fact>
    Public Sub SendingPostsTheFieldsAndReturnsTheServiceReply()
        ' The service appends each request it receives to this file; the last line is taken to be
        ' this test's request.
        Dim record As String = If(Environment.GetEnvironmentVariable("SYMBOL_RECORD"), "/tmp/symbolservice-requests.txt")
        ' The unique stamp in field g ties the reply and the recorded line to this request alone.
        Dim stamp As String = Guid.NewGuid().ToString("N")
        Using form As New frm_Main
            ' The body is URL-encoded: %40 is "@", %2F is "/" and "+" is a space. The recorded
            ' fields asserted below show them decoded.
            Dim reply As String = form.postPHP("https://" & Service & "PMSymReq.php", "POST",
                "a=Ann&b=Lee&c=Lee+Interiors&d=ann%40lee.example&e=ACM&f=CAT-9&g=" & stamp & "&h=10%2F01%2F2026&i=3D&j=&k=Wrong+Size&l=")

            Assert.Contains("part " & stamp & " of catalog CAT-9", reply)
            Assert.Contains("Ann Lee", reply)
        End Using
        Dim recorded As String = File.ReadAllLines(record).Last()
        Assert.Contains("""g"": """ & stamp & """", recorded)
        Assert.Contains("""d"": ""ann@lee.example""", recorded)
        Assert.Contains("""h"": ""10/01/2026""", recorded)
    End Sub

    <Fact>
    Public Sub CancelClosesTheForm()
        ' The form is not in a Using block, because pressing Cancel must dispose it. Closing a
        ' form opened with Show disposes it, which is what IsDisposed checks.
        Dim form As New frm_Main
        form.Show()
        WaitForUpdateCheck(form)

        form.btnCancel.PerformClick()

        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub CompareDatesRules()
        Using form As New frm_Main
            ' Only the day counts. 06/01 is "Currently Updated" against 06/01 14:30, but 05/31
            ' still needs an update against 06/01 00:01.
            Assert.Equal("Currently Updated", form.CompareDates("06/01/2026", "06/01/2026 14:30"))
            Assert.Equal("Currently Updated", form.CompareDates("07/01/2026", "06/01/2026"))
            Assert.Equal("UPDATE REQUIRED", form.CompareDates("05/31/2026", "06/01/2026 00:01"))
            ' If either side is not a date ("NA", a blank, an empty string or "someday"), the
            ' result is an empty string rather than a verdict.
            Assert.Equal("", form.CompareDates("06/01/2026", "NA"))
            Assert.Equal("", form.CompareDates(" ", "06/01/2026"))
            Assert.Equal("", form.CompareDates("06/01/2026", ""))
            Assert.Equal("", form.CompareDates("someday", "06/01/2026"))
        End Using
    End Sub

    <Fact>
    Public Sub ReadINIWithAMissingFileOrKey()
        Using form As New frm_Main
            Dim installed As String = Path.Combine(folder, "PSSymbolsInstalled.ini")
            ' Section and key names match regardless of case. A missing key or a missing file
            ' gives the default, and a missing section gives the "" passed as the default.
            Assert.Equal("ACM", form.ReadINI(installed, "acme seating", "mfg", "none"))
            Assert.Equal("none", form.ReadINI(installed, "Acme Seating", "Catalog", "none"))
            Assert.Equal("none", form.ReadINI(Path.Combine(folder, "missing.ini"), "Acme Seating", "MFG", "none"))
            Assert.Equal("", form.ReadINI(installed, "Nobody", "MFG", ""))
        End Using
    End Sub
End Class
