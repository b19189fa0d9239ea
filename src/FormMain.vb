Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Xml.Schema
Imports System.ComponentModel

''' <summary>
''' Main window: it holds the chosen input path in txtInputFile, runs the recovery methods on the UI
''' thread, and reports through message boxes and the window title.
''' </summary>
Public Class FormMain

#Region " Constants and Member Variables "

    ''' <summary>
    ''' The application name, shown as the window title whenever UpdateUI re-enables the form and as
    ''' the caption of the manual-recovery question in Impl_Recover_Auto.
    ''' </summary>
    Protected Const _strAppName As String = "Savvy DOCX Recovery"
    ''' <summary>
    ''' Because this is a constant, TraceMsgBox drops every tool output passed to it while the value
    ''' is False. Set it to True to see each tool's standard output and error in a message box as
    ''' the methods run.
    ''' </summary>
    Protected Const _bShowTraces As Boolean = False

    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on worker_DoWork binds to whichever
    ''' BackgroundWorker is assigned here. In this form its only job is quitting Word off the UI
    ''' thread.
    ''' </summary>
    Private WithEvents _worker As BackgroundWorker

#End Region

#Region " Properties "

    ''' <summary>
    ''' Read-only wrapper over _strAppName. UpdateUI reads it to restore the title after
    ''' "Processing..." or "Opening...".
    ''' </summary>
    Public ReadOnly Property AppName() As String
        Get
            Return _strAppName
        End Get
    End Property

#End Region

#Region " Constructor "

    Public Sub New()
        Me.InitializeComponent()
        ' One worker is created per form and reused. SafeQuitWord waits for it to go idle before
        ' queuing another Quit, because one BackgroundWorker cannot run two jobs at once.
        _worker = New BackgroundWorker
        _worker.WorkerSupportsCancellation = True
    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Recursively removes the shared temp folder left by earlier runs before any method uses it.
    ''' Failures such as a file still locked by another process are swallowed, so loading goes on
    ''' and the methods create the folder again when they need it.
    ''' </summary>
    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' This is the same path every recovery method builds. It is the only recursive removal
            ' of the whole folder: the catch blocks in the methods remove it only when it is
            ' already empty.
            Dim strTempFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "SavvyRecovery")
            If IO.Directory.Exists(strTempFolder) Then
                IO.Directory.Delete(strTempFolder, True)
            End If
        Catch
        End Try

    End Sub

    Private Sub btnAutoRecover_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAutoRecover.Click

        ' Auto mode from the main button; the menu item and the popup item below reach the same
        ' routine.
        Impl_Recover_Auto()

    End Sub

    Private Sub btnRecoverMethods_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRecoverMethods.Click

        ' Anchors the popup at the button's top-right corner. Right and Top are in the coordinates
        ' of the button's parent, and the form's PointToScreen treats them as form client
        ' coordinates before the popup is shown at that screen point.
        Dim loc As Point = New Point(btnRecoverMethods.Right, btnRecoverMethods.Top)
        loc = Me.PointToScreen(loc)
        popupRecover.Show(loc)

    End Sub

    Private Sub menuitemAuto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuitemAuto.Click

        Impl_Recover_Auto()

    End Sub

    Private Sub menuitemMethod2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuitemMethod2.Click

        Impl_Recover_Method_2(False)

    End Sub

    Private Sub menuitemMethod3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuitemMethod3.Click

        Impl_Recover_Method_3(False)

    End Sub

    ''' <summary>
    ''' Menu and popup entries run a single method with bSilent False, so a failure is reported in a
    ''' message box and no other method is tried.
    ''' </summary>
    Private Sub menuitemMethod1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuitemMethod1.Click

        Impl_Recover_Method_1(False)

    End Sub

    Private Sub menuitemMethod4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuitemMethod4.Click

        Impl_Recover_Method_4(False)

    End Sub

    Private Sub popupmenuitemAuto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles popupmenuitemAuto.Click

        Impl_Recover_Auto()

    End Sub

    Private Sub popupmenuitemMethod1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles popupmenuitemMethod1.Click

        Impl_Recover_Method_1(False)

    End Sub

    Private Sub popupmenuitemMethod2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles popupmenuitemMethod2.Click

        Impl_Recover_Method_2(False)

    End Sub

    Private Sub popupmenuitemMethod3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles popupmenuitemMethod3.Click

        Impl_Recover_Method_3(False)

    End Sub

    Private Sub popupmenuitemMethod4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles popupmenuitemMethod4.Click

        Impl_Recover_Method_4(False)

    End Sub

    Private Sub miAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAbout.Click

        ' Shows the default instance of FormAbout without blocking, so the main form stays usable
        ' while it is open.
        FormAbout.Show()

    End Sub

    Private Sub miExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miExit.Click

        Me.Close()

    End Sub

    Private Sub miTryWordFix_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miTryWordFix.Click

        Impl_OpenWordFixUrl()

    End Sub

    Private Sub miHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miHelp.Click

        Impl_OpenHelpUrl()

    End Sub

    Private Sub txtInputFile_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtInputFile.DragEnter

        ' Only file-list drops are accepted. Anything else gets no drop effect, so DragDrop is not
        ' raised for it.
        If (e.Data.GetDataPresent(DataFormats.FileDrop)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    Private Sub txtInputFile_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtInputFile.DragDrop

        Try

            ' FileDrop data is an array of full paths; the False argument stops conversion from
            ' other data formats.
            Dim files As String() = CType(e.Data.GetData(DataFormats.FileDrop, False), String())

            If Not files Is Nothing Then
                If files.Length > 0 Then
                    ' Only the first dropped item is used. File.Exists is False for folders and
                    ' missing paths, so dropping a folder leaves the text box unchanged, and any
                    ' exception from the drop data is swallowed.
                    Dim fileName As String = files(0)
                    If IO.File.Exists(fileName) Then
                        Me.txtInputFile.Text = fileName
                    End If
                End If
            End If

        Catch

        End Try

    End Sub

    Private Sub picWordFixLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picWordFixLink.Click

        Impl_OpenWordFixUrl()

    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click

        SelectFile()

    End Sub

    ''' <summary>
    ''' Opens a web page through the shell's default handler. UseShellExecute must be True for a URL
    ''' to start as a document rather than as an executable. Any failure to launch is ignored.
    ''' </summary>
    Private Sub Impl_OpenWordFixUrl()

        Try
            Dim proc As New System.Diagnostics.Process
            proc.StartInfo.FileName = "http://www.cimaware.com/info/info.php?lang=en&id=AFFILIATE_ID&path=wordfix.html"
            proc.StartInfo.Arguments = ""
            proc.StartInfo.UseShellExecute = True
            proc.Start()
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Uses the same pattern as Impl_OpenWordFixUrl, for the help page.
    ''' </summary>
    Private Sub Impl_OpenHelpUrl()

        Try
            Dim proc As New System.Diagnostics.Process
            proc.StartInfo.FileName = "http://www.docrepair.example/quick-word-help.htm"
            proc.StartInfo.Arguments = ""
            proc.StartInfo.UseShellExecute = True
            proc.Start()
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Reads the input file from start to end through an XmlValidatingReader and shows each
    ''' validation message as it is raised. A final "valid" message follows when the counter i is
    ''' still zero. If the file cannot be opened or parsed, the read stops and the outer handler
    ''' shows the error, which also skips the final message.
    ''' </summary>
    Private Sub Impl_ValidateDocument()

        Try
            If String.IsNullOrEmpty(Me.txtInputFile.Text) Then
                ' Asks for a file when none is set. If the dialog is cancelled, the text stays
                ' empty and the next check skips validation entirely.
                SelectFile()
            End If

            Dim i As Integer = 0

            If Not String.IsNullOrEmpty(Me.txtInputFile.Text) Then
                Dim xmRead As XmlTextReader = New XmlTextReader(txtInputFile.Text)
                Dim eleVal As XmlValidatingReader = New XmlValidatingReader(xmRead)

                ' With a handler attached, validation problems are raised as events instead of
                ' exceptions, so they are shown but do not stop the loop.
                AddHandler eleVal.ValidationEventHandler, AddressOf Me.ValidationEventHandler
                While (eleVal.Read())
                    Try

                    Catch eX As Exception
                        i = i + 1
                        MessageBox.Show(eX.Message)
                    End Try
                End While

                ' Reached only when no exception ended the read. Messages shown through
                ' ValidationEventHandler do not change i.
                If i = 0 Then
                    MessageBox.Show("Selected document seem to be valid")
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Shows a modal open-file dialog and writes the chosen path into txtInputFile only when the
    ''' user clicks OK. Callers detect a cancel by testing the text box again afterwards.
    ''' </summary>
    Private Sub SelectFile()
        Dim dlgOpen As New OpenFileDialog()
        ' Each description and pattern pair is separated by "|". The "*.docx;*.docm" pattern lists
        ' both extensions under the first entry.
        dlgOpen.Filter = "Microsoft Word Documents (*.docx;*.docm)|*.docx;*.docm|All files (*.*)|*.*||"
        ' Restores the process's current directory after the dialog. startDir, ChDir(startDir)
        ' and FileCopy("zip.exe") all depend on it staying where the tools are.
        dlgOpen.RestoreDirectory = True
        Dim result As DialogResult = dlgOpen.ShowDialog()

        If result = DialogResult.OK Then
            ' A path set here is what every recovery method and Impl_ValidateDocument read back
            ' through txtInputFile.Text.
            Me.txtInputFile.Text = dlgOpen.FileName
        End If
    End Sub

    ''' <summary>
    ''' Shows each validation problem reported by the reader in Impl_ValidateDocument in its own
    ''' message box, one box per event.
    ''' </summary>
    Public Sub ValidationEventHandler(ByVal sender As Object, ByVal e As ValidationEventArgs)
        MessageBox.Show(e.Message)
    End Sub

    ''' <summary>
    ''' Processes pending window messages, so repaints and title changes appear while recovery runs
    ''' synchronously on the UI thread. Events are handled inside this call, which is why
    ''' UpdateUI(False) disables the input and menus before the long steps start.
    ''' </summary>
    Private Sub PumpMessages()

        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Switches the form between busy and ready. False sets the title to "Processing..." and
    ''' disables the file box, both recovery buttons, the truncation amount and the main menu; True
    ''' restores the title from AppName and enables them again. Pumping before and after lets the
    ''' new state show at once.
    ''' </summary>
    Private Sub UpdateUI(ByVal bEnable As Boolean)

        PumpMessages()
        Try
            If bEnable Then
                Me.Text = Me.AppName
            Else
                Me.Text = "Processing..."
            End If
            txtInputFile.Enabled = bEnable
            btnAutoRecover.Enabled = bEnable
            btnRecoverMethods.Enabled = bEnable
            txtTruncationAmount.Enabled = bEnable
            menuMain.Enabled = bEnable
        Catch

        End Try
        PumpMessages()

    End Sub

#End Region

#Region " Business Logic "

    ''' <summary>
    ''' Runs the methods silently in the order 1, 4, 2, 3 and stops at the first one that returns
    ''' True. Manual recovery is offered only when all four fail. Each method re-enables the form
    ''' itself on return; this routine manages only the file box, the Browse button and the progress
    ''' bar.
    ''' </summary>
    Private Sub Impl_Recover_Auto()

        ' The file is asked for once here, so a cancel runs none of the methods.
        If String.IsNullOrEmpty(Me.txtInputFile.Text) Then
            SelectFile()
        End If
        ' A cancelled dialog leaves the text empty, and auto mode ends here before any control is
        ' changed.
        If String.IsNullOrEmpty(Me.txtInputFile.Text) Then
            Return
        End If

        ' Hiding the file box and the Browse button keeps the path fixed. Each method reads
        ' txtInputFile.Text again, so every attempt uses the same file, and btnBrowse is not among
        ' the controls UpdateUI disables.
        txtInputFile.Visible = False
        btnBrowse.Visible = False
        progressAuto.Visible = True
        ' Starting at 1 shows a sliver of progress before Method 1 begins. The PerformStep calls
        ' below advance the bar for each stage reached, so the bar moves further the more methods
        ' are tried.
        progressAuto.Value = 1
        PumpMessages()

        ' Silent mode makes a failure return False with no message box, which lets the next method
        ' run.
        Dim bResult As Boolean = Impl_Recover_Method_1(True)

        If Not bResult Then
            progressAuto.PerformStep()
            ' Method 4 runs the same steps as Method 1 but first deletes extracted files that 7z
            ' reports as damaged.
            bResult = Impl_Recover_Method_4(True)

            If Not bResult Then
                progressAuto.PerformStep()
                ' Method 2 rebuilds around the embedded blank package and keeps only the recovered
                ' document.xml.
                bResult = Impl_Recover_Method_2(True)
                progressAuto.PerformStep()

                If Not bResult Then
                    progressAuto.PerformStep()
                    ' Method 3 is the only method that does not start from zip -FF; it relies on
                    ' coffec.exe to salvage the package.
                    bResult = Impl_Recover_Method_3(True)
                    progressAuto.PerformStep()

                    If Not bResult Then
                        ' Reached only when all four methods returned False. Yes opens a contact
                        ' page through the shell; No ends the attempt.
                        Dim res As DialogResult = MessageBox.Show("Failed to recover the document. Do you wish to submit the document for manual recovery?", _strAppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                        If res = Windows.Forms.DialogResult.Yes Then
                            System.Diagnostics.Process.Start("http://www.docrepair.example/contact.htm")
                        End If
                    End If
                End If
            End If
        End If

        ' Runs after both success and failure, because the methods report failure through their
        ' return value instead of throwing.
        txtInputFile.Visible = True
        btnBrowse.Visible = True
        progressAuto.Visible = False

    End Sub

    ''' <summary>
    ''' Rebuilds the zip container of a copy of the input with zip -FF, extracts it with 7z, and
    ''' repairs word\document.xml in three steps: xmlval.exe reports an error offset, trunc.exe is
    ''' given a position a set amount before it, and xmllint --recover rewrites the file. The
    ''' extracted folder is zipped back into qwr-repaired-&lt;name&gt;, copied to the temp folder
    ''' root and opened in Word with OpenAndRepair. Returns True only once Word is showing the file;
    ''' any exception returns False.
    ''' </summary>
    Private Function Impl_Recover_Method_1(ByVal bSilent As Boolean) As Boolean

        Dim bSucceeded As Boolean = False
        Dim objWordApp As Microsoft.Office.Interop.Word.Application = Nothing
        ' Shared with the other methods and FormMain_Load. Every name inside it depends only on
        ' the input file name, so attempts on the same file use the same paths.
        Dim strTempFolder As String = Path.Combine(Path.GetTempPath(), "SavvyRecovery")

        Try
            ' Asks for a file only when no path is set. In auto mode the path is already chosen,
            ' so no dialog appears from here.
            If String.IsNullOrEmpty(Me.txtInputFile.Text) Then
                SelectFile()
            End If

            If Not String.IsNullOrEmpty(Me.txtInputFile.Text) Then
                ' Disables the form before the first long step. The matching UpdateUI(True) sits
                ' after the Try block, so it runs on success, after a caught exception and after a
                ' cancelled dialog.
                UpdateUI(False)

                'Save Document Name and Directory of Document
                Dim fileNameDir As String = Me.txtInputFile.Text
                ' Captured before any ChDir so that the ChDir(startDir) calls below can return to
                ' it. The relative "zip.exe" in the FileCopy below is resolved against this
                ' directory.
                Dim startDir As String = System.IO.Directory.GetCurrentDirectory()

                Dim infoReader As System.IO.FileInfo

                'get filename from path
                infoReader = New System.IO.FileInfo(fileNameDir)
                ' FileInfo.Name is the last path segment with its extension; for example
                ' "C:\Docs\My File.docx" gives "My File.docx".
                Dim newfilename As String = infoReader.Name

                'Replace Spaces in filename with _

                Dim UpdatedFileName As String = newfilename.Trim.Replace(" ", "_")

                'Add zipRepaired- to the beginning of Updated filename
                Dim repairedZipName = "zipRepaired-" & UpdatedFileName & ".zip"

                'Check if temp directory exists
                If System.IO.Directory.Exists(strTempFolder) Then
                Else
                    'Create temporary directory
                    System.IO.Directory.CreateDirectory(strTempFolder)
                End If

                ' All tools work on this copy. fileNameDir is used only as the copy source, so
                ' this method never writes to the user's file.
                Dim tempDoc As String = strTempFolder & "\" & UpdatedFileName
                'Copy Document to temp directory
                FileCopy(fileNameDir, tempDoc)

                Dim repairedZip As String = strTempFolder & "\" & repairedZipName
                ' zip's -FF mode scans tempDoc for entries and writes a rebuilt archive to
                ' repairedZip through --out, leaving tempDoc as it was. For "My File.docx" this
                ' gives %TEMP%\SavvyRecovery\zipRepaired-My_File.docx.zip. The quotes keep a temp
                ' path that contains spaces as one argument.
                Dim cmdZipFix As String = "-FF """ & tempDoc & """ " & "--out " & """" & repairedZip & """"
                PumpMessages()

                Dim zipProcT As New System.Diagnostics.Process
                zipProcT.StartInfo.FileName = "zip.exe"
                zipProcT.StartInfo.Arguments = cmdZipFix
                ' Redirection needs UseShellExecute False. With CreateNoWindow the tool runs
                ' hidden, so any question it asks can only be answered through the redirected
                ' input.
                zipProcT.StartInfo.UseShellExecute = False
                zipProcT.StartInfo.RedirectStandardError = True
                zipProcT.StartInfo.RedirectStandardInput = True
                zipProcT.StartInfo.RedirectStandardOutput = True
                zipProcT.StartInfo.CreateNoWindow = True
                zipProcT.Start()
                ' Answers in advance the yes/no question zip may ask in -FF mode, so the hidden
                ' process does not wait for input.
                zipProcT.StandardInput.WriteLine("y")

                Dim stdOutputz As System.IO.StreamReader = zipProcT.StandardOutput
                ' ReadToEnd returns only when the tool closes its output, which happens as it
                ' exits. Standard output is drained completely before standard error is read.
                Dim strStdOutputz As String = stdOutputz.ReadToEnd()

                Dim stdErrorz As System.IO.StreamReader = zipProcT.StandardError
                Dim strStdErrorz As String = stdErrorz.ReadToEnd()

                TraceMsgBox("Zip output is " & strStdOutputz)
                TraceMsgBox("Zip error is " & strStdErrorz)

                ' WaitForExit comes after the streams are drained, and Close frees the process
                ' handle. No exit code is read, so a tool's result is seen only through the files
                ' that later steps find.
                zipProcT.WaitForExit()
                zipProcT.Close()

                PumpMessages()

                Dim zipRName As String = "zipRepaired-" & UpdatedFileName
                ' The extract folder is named after the repaired zip without ".docx". For
                ' example "My File.docx" gives %TEMP%\SavvyRecovery\zipRepaired-My_File.
                Dim extractDirName As String = DelFromRight(".docx", zipRName)

                Dim extractDir As String = strTempFolder & "\" & extractDirName

                Dim zipProc As New System.Diagnostics.Process
                ' 7z x extracts with the archive's folder structure into the folder given right
                ' after -o, with no space between them. For the example, word\document.xml ends up
                ' under %TEMP%\SavvyRecovery\zipRepaired-My_File.
                Dim cmdExtract As String = "x " & """" & repairedZip & """" & " -o" & """" & extractDir & """"
                zipProc.StartInfo.FileName = "7z.exe"
                zipProc.StartInfo.Arguments = cmdExtract
                zipProc.StartInfo.UseShellExecute = False
                zipProc.StartInfo.RedirectStandardError = True
                zipProc.StartInfo.RedirectStandardInput = True
                zipProc.StartInfo.RedirectStandardOutput = True
                zipProc.StartInfo.CreateNoWindow = True
                zipProc.Start()
                ' Answers a possible prompt from 7z, for example about files already present from
                ' an earlier attempt, so the hidden process does not stall.
                zipProc.StandardInput.WriteLine("u")

                Dim stdOutput As System.IO.StreamReader = zipProc.StandardOutput
                Dim strStdOutput As String = stdOutput.ReadToEnd()

                Dim stdError As System.IO.StreamReader = zipProc.StandardError
                Dim strStdError As String = stdError.ReadToEnd()

                TraceMsgBox("7z output is " & strStdOutput)
                TraceMsgBox("7z error is " & strStdError)

                zipProc.WaitForExit()
                zipProc.Close()

                PumpMessages()

                Dim xmlvalProc As New System.Diagnostics.Process
                ' Kept with its surrounding quotes so the same string can go into the xmlval,
                ' trunc and xmllint command lines; it is used only as command-line text.
                Dim docXmlPath As String = """" & extractDir & "\word\document.xml" & """"
                xmlvalProc.StartInfo.FileName = "xmlval.exe"
                xmlvalProc.StartInfo.Arguments = docXmlPath
                xmlvalProc.StartInfo.UseShellExecute = False
                xmlvalProc.StartInfo.RedirectStandardError = True
                xmlvalProc.StartInfo.RedirectStandardInput = True
                xmlvalProc.StartInfo.RedirectStandardOutput = True
                xmlvalProc.StartInfo.CreateNoWindow = True
                ' xmlval.exe gets only the quoted path. Only its standard error is used
                ' afterwards, to find the failing byte offset.
                xmlvalProc.Start()


                Dim stdOutputV As System.IO.StreamReader = xmlvalProc.StandardOutput
                Dim strStdOutputV As String = stdOutputV.ReadToEnd()

                Dim stdErrorV As System.IO.StreamReader = xmlvalProc.StandardError
                Dim strStdErrorV As String = stdErrorV.ReadToEnd()

                TraceMsgBox("xmlValidate output is " & strStdOutputV)
                TraceMsgBox("xmlValidate error is " & strStdErrorV)

                xmlvalProc.WaitForExit()
                xmlvalProc.Close()

                PumpMessages()

                ' Takes the first "byte N" in the validator's error text. For "... at byte 1234"
                ' the match is "byte 1234", DelFromLeft strips "byte " to leave "1234", and n
                ' becomes 1234. With no match, m.ToString is empty, DelFromLeft returns it
                ' unchanged, TryParse fails and n stays 0.
                Dim m As Match = Regex.Match(strStdErrorV, "byte [0-9]+")
                Dim position As String = m.ToString
                Dim str As String = DelFromLeft("byte ", position)
                Dim n As Integer
                Integer.TryParse(str, n)

                ' Steps back from the reported offset by the amount in txtTruncationAmount; for
                ' example n = 1234 with an amount of 200 gives 1034. When n is 0 the result is the
                ' negative of the amount, and that value is passed on unchanged.
                Dim truncPos As Int32 = System.Convert.ToInt32(n - txtTruncationAmount.Value)
                Dim sTruncPos As String = System.Convert.ToString(truncPos)

                Dim truncProc As New System.Diagnostics.Process
                ' The arguments are the quoted document.xml path followed by the position. The
                ' next step reads the same path, so any change trunc.exe makes has to be to that
                ' file.
                Dim cmdTrunc As String = docXmlPath & " " & sTruncPos

                truncProc.StartInfo.FileName = "trunc.exe"
                truncProc.StartInfo.Arguments = cmdTrunc
                truncProc.StartInfo.UseShellExecute = False
                truncProc.StartInfo.RedirectStandardError = True
                truncProc.StartInfo.RedirectStandardOutput = True
                truncProc.StartInfo.CreateNoWindow = True
                truncProc.Start()


                Dim stdOutputT As System.IO.StreamReader = truncProc.StandardOutput
                Dim strStdOutputT As String = stdOutputT.ReadToEnd()

                Dim stdErrorT As System.IO.StreamReader = truncProc.StandardError
                Dim strStdErrorT As String = stdErrorT.ReadToEnd()

                TraceMsgBox("Truncate output is " & strStdOutputT)
                TraceMsgBox("Truncate error is " & strStdErrorT)

                truncProc.WaitForExit()
                truncProc.Close()

                PumpMessages()

                Dim xmlRecProc As New System.Diagnostics.Process
                ' --recover makes xmllint keep what it can parse past errors, and -o writes the
                ' result back over the same document.xml, so the recovered body replaces the
                ' truncated one inside the extracted package.
                Dim cmdRecover As String = "--recover " & docXmlPath & " -o " & docXmlPath
                xmlRecProc.StartInfo.FileName = "xmllint.exe"
                xmlRecProc.StartInfo.Arguments = cmdRecover
                xmlRecProc.StartInfo.UseShellExecute = False
                xmlRecProc.StartInfo.RedirectStandardError = True
                xmlRecProc.StartInfo.RedirectStandardOutput = True
                xmlRecProc.StartInfo.CreateNoWindow = True
                xmlRecProc.Start()


                Dim stdOutputR As System.IO.StreamReader = xmlRecProc.StandardOutput
                Dim strStdOutputR As String = stdOutputR.ReadToEnd()

                Dim stdErrorR As System.IO.StreamReader = xmlRecProc.StandardError
                Dim strStdErrorR As String = stdErrorR.ReadToEnd()

                TraceMsgBox("XmlRecover output is " & strStdOutputR)
                TraceMsgBox("XmlRecover error is " & strStdErrorR)

                xmlRecProc.WaitForExit()
                xmlRecProc.Close()

                PumpMessages()

                'Copy zip.exe to tempdir
                Dim zipPath As String = Path.Combine(extractDir, "zip.exe")
                ' "zip.exe" is resolved against the current directory, so this relies on
                ' ChDir(startDir) having restored it at the end of any earlier run.
                FileCopy("zip.exe", zipPath)


                ' The archive is written inside extractDir as qwr-repaired-My_File.docx.
                ' ChDir(extractDir) comes first so that zip stores entries relative to the package
                ' root, such as word/document.xml, not full temp paths. -x zip.exe keeps the
                ' copied tool out of the archive.
                Dim zipdoc As String = extractDir & "\qwr-repaired-" & UpdatedFileName
                Dim cmdZip As String = "-r " & """" & zipdoc & """" & " * -x zip.exe"
                ChDir(extractDir)

                Dim zipProc2 As New System.Diagnostics.Process
                ' Started by bare name after ChDir(extractDir), the folder where the copy made
                ' above now sits.
                zipProc2.StartInfo.FileName = "zip.exe"
                zipProc2.StartInfo.Arguments = cmdZip
                zipProc2.StartInfo.UseShellExecute = False
                zipProc2.StartInfo.CreateNoWindow = True
                zipProc2.StartInfo.RedirectStandardError = True
                zipProc2.StartInfo.RedirectStandardOutput = True
                zipProc2.Start()


                Dim stdOutput2 As System.IO.StreamReader = zipProc2.StandardOutput
                Dim strStdOutput2 As String = stdOutput2.ReadToEnd()

                Dim stdError2 As System.IO.StreamReader = zipProc2.StandardError
                Dim strStdError2 As String = stdError2.ReadToEnd()

                TraceMsgBox("Zip output is " & strStdOutput2)
                TraceMsgBox("Zip error is " & strStdError2)

                zipProc2.WaitForExit()
                zipProc2.Close()

                PumpMessages()

                ' finalPath lifts the result to the temp folder root, for example
                ' %TEMP%\SavvyRecovery\qwr-repaired-My_File.docx, so it survives the deletion of
                ' extractDir.
                Dim nameOnly As String = Path.GetFileName(zipdoc)
                Dim finalPath As String = Path.Combine(strTempFolder, nameOnly)

                Try
                    ' The result is copied out of extractDir before extractDir is deleted
                    ' recursively below. Reordering these would delete the repaired file.
                    FileCopy(zipdoc, finalPath)
                Catch
                    ' A result that zip did not make, or that can't be copied out, fails the
                    ' method here with the current directory restored, rather than opening a stale
                    ' or missing file in Word.
                    ChDir(startDir)
                    Throw
                End Try

                PumpMessages()

                ' The working directory must leave extractDir before extractDir is deleted below.
                ' Windows refuses to delete a process's current directory. If an exception is thrown
                ' after ChDir(extractDir), the current directory stays inside the temp folder.
                ChDir(startDir)

                Try
                    ' Intermediate files are removed one at a time with errors ignored, so a file
                    ' still in use does not turn a finished recovery into a failure.
                    System.IO.File.Delete(repairedZip)
                Catch
                End Try

                PumpMessages()

                Try
                    System.IO.File.Delete(tempDoc)
                Catch
                End Try

                Try
                    ' Recursive, so the extracted package and the intermediate archive inside
                    ' extractDir both go.
                    System.IO.Directory.Delete(extractDir, True)
                Catch
                End Try

                PumpMessages()

                'Open repaired doc
                Me.Text = "Opening..."
                ' A new Word instance is started for each successful attempt. It is assigned to
                ' objWordApp first so that the catch block can quit it if Open or Visible throws.
                objWordApp = New Microsoft.Office.Interop.Word.ApplicationClass
                PumpMessages()

                ' OpenAndRepair asks Word to apply its own repair while opening. The returned
                ' document is not used further, and Word is left running for the user.
                Dim objDocument As Microsoft.Office.Interop.Word.Document = objWordApp.Documents.Open(finalPath, OpenAndRepair:=True)
                PumpMessages()

                objWordApp.Visible = True
                ' Set only after Word shows the document, so True means the user can see the
                ' result.
                bSucceeded = True

            End If
        Catch ex As Exception

            Try
                ' Without the recursive flag this succeeds only when the temp folder is already
                ' empty. Otherwise the error is swallowed, and what is left waits for
                ' FormMain_Load on the next start.
                System.IO.Directory.Delete(strTempFolder)
            Catch

            End Try
            If bSilent Then
                ' objWordApp is non-Nothing here only when the failure came after Word was
                ' started; SafeQuitWord then quits it on the worker.
                SafeQuitWord(objWordApp)
            Else
                ' Interactive runs show the exception text and leave any Word instance that was
                ' started running.
                MessageBox.Show(ex.Message)
            End If
        End Try

        ' Runs on every path out of the Try, so the form is enabled again however the method ends.
        UpdateUI(True)
        Return bSucceeded

    End Function

    ''' <summary>
    ''' Shares the first half of Method 1 (zip -FF, 7z extraction, validate, truncate, xmllint) but
    ''' does not repack the damaged package. It extracts the embedded Blank resource into a fresh
    ''' Blank folder, copies the recovered word\document.xml over the blank package's copy and zips
    ''' that folder, so only the main document body comes from the damaged file. The return value,
    ''' bSilent handling and temp-folder cleanup follow Method 1.
    ''' </summary>
    Private Function Impl_Recover_Method_2(ByVal bSilent As Boolean) As Boolean

        Dim bSucceeded As Boolean = False
        Dim objWordApp As Microsoft.Office.Interop.Word.Application = Nothing
        Dim strTempFolder As String = Path.Combine(Path.GetTempPath(), "SavvyRecovery")

        Try
            If String.IsNullOrEmpty(Me.txtInputFile.Text) Then
                SelectFile()
            End If

            If Not String.IsNullOrEmpty(Me.txtInputFile.Text) Then
                UpdateUI(False)

                'Save Document Name and Directory of Document
                Dim fileNameDir As String = Me.txtInputFile.Text
                Dim startDir As String = System.IO.Directory.GetCurrentDirectory()

                Dim infoReader As System.IO.FileInfo

                'get filename from path
                infoReader = New System.IO.FileInfo(fileNameDir)
                Dim newfilename As String = infoReader.Name

                'Replace Spaces in filename with _

                Dim UpdatedFileName As String = newfilename.Trim.Replace(" ", "_")

                'Add zipRepaired- to the beginning of Updated filename
                Dim repairedZipName = "zipRepaired-" & UpdatedFileName & ".zip"

                'Check if temp directory exists
                If System.IO.Directory.Exists(strTempFolder) Then
                Else
                    'Create temporary directory
                    System.IO.Directory.CreateDirectory(strTempFolder)
                End If

                Dim tempDoc As String = strTempFolder & "\" & UpdatedFileName
                'Copy Document to temp directory
                FileCopy(fileNameDir, tempDoc)

                Dim repairedZip As String = strTempFolder & "\" & repairedZipName
                Dim cmdZipFix As String = "-FF """ & tempDoc & """ " & "--out " & """" & repairedZip & """"
                PumpMessages()

                Dim zipProcT As New System.Diagnostics.Process
                zipProcT.StartInfo.FileName = "zip.exe"
                zipProcT.StartInfo.Arguments = cmdZipFix
                zipProcT.StartInfo.UseShellExecute = False
                zipProcT.StartInfo.RedirectStandardError = True
                zipProcT.StartInfo.RedirectStandardInput = True
                zipProcT.StartInfo.RedirectStandardOutput = True
                zipProcT.StartInfo.CreateNoWindow = True
                zipProcT.Start()
                zipProcT.StandardInput.WriteLine("y")

                Dim stdOutputz As System.IO.StreamReader = zipProcT.StandardOutput
                Dim strStdOutputz As String = stdOutputz.ReadToEnd()

                Dim stdErrorz As System.IO.StreamReader = zipProcT.StandardError
                Dim strStdErrorz As String = stdErrorz.ReadToEnd()

                TraceMsgBox("Zip output is " & strStdOutputz)
                TraceMsgBox("Zip error is " & strStdErrorz)

                zipProcT.WaitForExit()
                zipProcT.Close()

                PumpMessages()

                Dim zipRName As String = "zipRepaired-" & UpdatedFileName
                Dim extractDirName As String = DelFromRight(".docx", zipRName)

                Dim extractDir As String = strTempFolder & "\" & extractDirName

                Dim zipProc As New System.Diagnostics.Process
                Dim cmdExtract As String = "x " & """" & repairedZip & """" & " -o" & """" & extractDir & """"
                zipProc.StartInfo.FileName = "7z.exe"
                zipProc.StartInfo.Arguments = cmdExtract
                zipProc.StartInfo.UseShellExecute = False
                zipProc.StartInfo.RedirectStandardError = True
                zipProc.StartInfo.RedirectStandardInput = True
                zipProc.StartInfo.RedirectStandardOutput = True
                zipProc.StartInfo.CreateNoWindow = True
                zipProc.Start()
                zipProc.StandardInput.WriteLine("u")

                Dim stdOutput As System.IO.StreamReader = zipProc.StandardOutput
                Dim strStdOutput As String = stdOutput.ReadToEnd()

                Dim stdError As System.IO.StreamReader = zipProc.StandardError
                Dim strStdError As String = stdError.ReadToEnd()

                TraceMsgBox("7z output is " & strStdOutput)
                TraceMsgBox("7z error is " & strStdError)

                zipProc.WaitForExit()
                zipProc.Close()

                PumpMessages()

                ' GetTempFileName creates a uniquely named empty file in the system temp folder.
                ' The resource bytes are written into it so that 7z can read the blank package
                ' from disk.
                Dim blankFile As String = System.IO.Path.GetTempFileName
                System.IO.File.WriteAllBytes(blankFile, My.Resources.Blank)
                Dim blankDir As String = Path.Combine(strTempFolder, "Blank")

                ' A Blank folder left from an earlier attempt is removed first, so none of its
                ' files can end up in the new archive.
                If System.IO.Directory.Exists(blankDir) Then
                    System.IO.Directory.Delete(blankDir, True)
                End If

                System.IO.Directory.CreateDirectory(blankDir)

                ' zipProc is reused for a second 7z run. Its output is neither read nor traced
                ' here; the code only waits for it to exit.
                zipProc = New System.Diagnostics.Process
                zipProc.StartInfo.FileName = "7z.exe"
                zipProc.StartInfo.Arguments = "x " & """" & blankFile & """" & " -o" & """" & blankDir & """"
                zipProc.StartInfo.UseShellExecute = False
                zipProc.StartInfo.RedirectStandardError = True
                zipProc.StartInfo.RedirectStandardInput = True
                zipProc.StartInfo.RedirectStandardOutput = True
                zipProc.StartInfo.CreateNoWindow = True
                zipProc.Start()
                zipProc.StandardInput.WriteLine("u")
                zipProc.WaitForExit()
                zipProc.Close()
                ' The temporary resource file is no longer needed once extracted. A failure to
                ' delete it is not caught here and fails the whole method.
                System.IO.File.Delete(blankFile)

                PumpMessages()

                Dim xmlvalProc As New System.Diagnostics.Process
                Dim docXmlPath As String = """" & extractDir & "\word\document.xml" & """"
                xmlvalProc.StartInfo.FileName = "xmlval.exe"
                xmlvalProc.StartInfo.Arguments = docXmlPath
                xmlvalProc.StartInfo.UseShellExecute = False
                xmlvalProc.StartInfo.RedirectStandardError = True
                xmlvalProc.StartInfo.RedirectStandardInput = True
                xmlvalProc.StartInfo.RedirectStandardOutput = True
                xmlvalProc.StartInfo.CreateNoWindow = True
                xmlvalProc.Start()


                Dim stdOutputV As System.IO.StreamReader = xmlvalProc.StandardOutput
                Dim strStdOutputV As String = stdOutputV.ReadToEnd()

                Dim stdErrorV As System.IO.StreamReader = xmlvalProc.StandardError
                Dim strStdErrorV As String = stdErrorV.ReadToEnd()

                TraceMsgBox("xmlValidate output is " & strStdOutputV)
                TraceMsgBox("xmlValidate error is " & strStdErrorV)

                xmlvalProc.WaitForExit()
                xmlvalProc.Close()

                PumpMessages()

                Dim m As Match = Regex.Match(strStdErrorV, "byte [0-9]+")
                Dim position As String = m.ToString
                Dim str As String = DelFromLeft("byte ", position)
                Dim n As Integer
                Integer.TryParse(str, n)

                Dim truncPos As Int32 = System.Convert.ToInt32(n - txtTruncationAmount.Value)
                Dim sTruncPos As String = System.Convert.ToString(truncPos)

                Dim truncProc As New System.Diagnostics.Process
                Dim cmdTrunc As String = docXmlPath & " " & sTruncPos

                truncProc.StartInfo.FileName = "trunc.exe"
                truncProc.StartInfo.Arguments = cmdTrunc
                truncProc.StartInfo.UseShellExecute = False
                truncProc.StartInfo.RedirectStandardError = True
                truncProc.StartInfo.RedirectStandardOutput = True
                truncProc.StartInfo.CreateNoWindow = True
                truncProc.Start()


                Dim stdOutputT As System.IO.StreamReader = truncProc.StandardOutput
                Dim strStdOutputT As String = stdOutputT.ReadToEnd()

                Dim stdErrorT As System.IO.StreamReader = truncProc.StandardError
                Dim strStdErrorT As String = stdErrorT.ReadToEnd()

                TraceMsgBox("Truncate output is " & strStdOutputT)
                TraceMsgBox("Truncate error is " & strStdErrorT)

                truncProc.WaitForExit()
                truncProc.Close()

                PumpMessages()

                Dim xmlRecProc As New System.Diagnostics.Process
                Dim cmdRecover As String = "--recover " & docXmlPath & " -o " & docXmlPath
                xmlRecProc.StartInfo.FileName = "xmllint.exe"
                xmlRecProc.StartInfo.Arguments = cmdRecover
                xmlRecProc.StartInfo.UseShellExecute = False
                xmlRecProc.StartInfo.RedirectStandardError = True
                xmlRecProc.StartInfo.RedirectStandardOutput = True
                xmlRecProc.StartInfo.CreateNoWindow = True
                xmlRecProc.Start()


                Dim stdOutputR As System.IO.StreamReader = xmlRecProc.StandardOutput
                Dim strStdOutputR As String = stdOutputR.ReadToEnd()

                Dim stdErrorR As System.IO.StreamReader = xmlRecProc.StandardError
                Dim strStdErrorR As String = stdErrorR.ReadToEnd()

                TraceMsgBox("XmlRecover output is " & strStdOutputR)
                TraceMsgBox("XmlRecover error is " & strStdErrorR)

                xmlRecProc.WaitForExit()
                xmlRecProc.Close()

                PumpMessages()

                'Copy zip.exe to tempdir
                Dim zipPath As String = Path.Combine(blankDir, "zip.exe")
                ' zip.exe is copied into blankDir because zip runs from that folder below; -x
                ' zip.exe keeps the copy out of the archive.
                FileCopy("zip.exe", zipPath)
                ' Replaces the blank package's document.xml with the recovered one. This needs the
                ' Blank resource to contain a word folder, or the copy throws and the method
                ' fails.
                FileCopy(extractDir & "\word\document.xml", blankDir & "\word\document.xml")


                Dim zipdoc As String = extractDir & "\qwr-repaired-" & UpdatedFileName
                Dim cmdZip As String = "-r " & """" & zipdoc & """" & " * -x zip.exe"
                ' The archive is built from the Blank folder, while its output path zipdoc still
                ' points into extractDir.
                ChDir(blankDir)

                Dim zipProc2 As New System.Diagnostics.Process
                zipProc2.StartInfo.FileName = "zip.exe"
                zipProc2.StartInfo.Arguments = cmdZip
                zipProc2.StartInfo.UseShellExecute = False
                zipProc2.StartInfo.CreateNoWindow = True
                zipProc2.StartInfo.RedirectStandardError = True
                zipProc2.StartInfo.RedirectStandardOutput = True
                zipProc2.Start()


                Dim stdOutput2 As System.IO.StreamReader = zipProc2.StandardOutput
                Dim strStdOutput2 As String = stdOutput2.ReadToEnd()

                Dim stdError2 As System.IO.StreamReader = zipProc2.StandardError
                Dim strStdError2 As String = stdError2.ReadToEnd()

                TraceMsgBox("Zip output is " & strStdOutput2)
                TraceMsgBox("Zip error is " & strStdError2)

                zipProc2.WaitForExit()
                zipProc2.Close()

                PumpMessages()

                ' Uses the same result file name as Method 1, so the results of different methods
                ' for one input share this path.
                Dim nameOnly As String = Path.GetFileName(zipdoc)
                Dim finalPath As String = Path.Combine(strTempFolder, nameOnly)

                Try
                    FileCopy(zipdoc, finalPath)
                Catch
                    ChDir(startDir)
                    Throw
                End Try

                PumpMessages()

                ChDir(startDir)

                Try
                    System.IO.File.Delete(repairedZip)
                Catch
                End Try

                PumpMessages()

                Try
                    System.IO.File.Delete(tempDoc)
                Catch
                End Try

                Try
                    ' Deletes the extracted package, which also holds zipdoc; this is done only
                    ' after the result has been copied out to finalPath.
                    System.IO.Directory.Delete(extractDir, True)
                Catch
                End Try

                Try
                    System.IO.Directory.Delete(blankDir, True)
                Catch
                End Try

                PumpMessages()

                'Open repaired doc
                Me.Text = "Opening..."
                objWordApp = New Microsoft.Office.Interop.Word.ApplicationClass
                PumpMessages()

                Dim objDocument As Microsoft.Office.Interop.Word.Document = objWordApp.Documents.Open(finalPath, OpenAndRepair:=True)
                PumpMessages()

                objWordApp.Visible = True
                bSucceeded = True

            End If
        Catch ex As Exception

            Try
                System.IO.Directory.Delete(strTempFolder)
            Catch

            End Try
            If bSilent Then
                SafeQuitWord(objWordApp)
            Else
                MessageBox.Show(ex.Message)
            End If
        End Try

        UpdateUI(True)
        Return bSucceeded

    End Function

    ''' <summary>
    ''' Salvages the copied input with coffec.exe instead of zip -FF and 7z. It then runs the same
    ''' validate, truncate and xmllint repair on the document.xml it finds and, like Method 2,
    ''' places that body into a freshly extracted Blank package before zipping. It is the last
    ''' method Impl_Recover_Auto tries. The return value, bSilent handling and final UpdateUI(True)
    ''' match the other methods.
    ''' </summary>
    Private Function Impl_Recover_Method_3(ByVal bSilent As Boolean) As Boolean

        Dim bSucceeded As Boolean = False
        Dim objWordApp As Microsoft.Office.Interop.Word.Application = Nothing
        Dim strTempFolder As String = Path.Combine(Path.GetTempPath(), "SavvyRecovery")

        Try
            If String.IsNullOrEmpty(Me.txtInputFile.Text) Then
                SelectFile()
            End If

            If Not String.IsNullOrEmpty(Me.txtInputFile.Text) Then
                UpdateUI(False)

                'Save Document Name and Directory of Document
                Dim fileNameDir As String = Me.txtInputFile.Text
                Dim startDir As String = System.IO.Directory.GetCurrentDirectory()

                Dim infoReader As System.IO.FileInfo

                'get filename from path
                infoReader = New System.IO.FileInfo(fileNameDir)
                Dim newfilename As String = infoReader.Name

                'Replace Spaces in filename with _

                Dim UpdatedFileName As String = newfilename.Trim.Replace(" ", "_")

                'Check if temp directory exists
                If System.IO.Directory.Exists(strTempFolder) Then
                Else
                    'Create temporary directory
                    System.IO.Directory.CreateDirectory(strTempFolder)
                End If

                ' No repairedZip is made here; the copy goes straight to the salvage tool.
                Dim tempDoc As String = strTempFolder & "\" & UpdatedFileName
                'Copy Document to temp directory
                FileCopy(fileNameDir, tempDoc)

                PumpMessages()

                ' The blank package is unpacked before salvage, the same way as in Method 2.
                Dim blankFile As String = System.IO.Path.GetTempFileName
                System.IO.File.WriteAllBytes(blankFile, My.Resources.Blank)
                Dim blankDir As String = Path.Combine(strTempFolder, "Blank")

                If System.IO.Directory.Exists(blankDir) Then
                    System.IO.Directory.Delete(blankDir, True)
                End If

                System.IO.Directory.CreateDirectory(blankDir)

                Dim zipProc As New System.Diagnostics.Process
                zipProc.StartInfo.FileName = "7z.exe"
                zipProc.StartInfo.Arguments = "x " & """" & blankFile & """" & " -o" & """" & blankDir & """"
                zipProc.StartInfo.UseShellExecute = False
                zipProc.StartInfo.RedirectStandardError = True
                zipProc.StartInfo.RedirectStandardInput = True
                zipProc.StartInfo.RedirectStandardOutput = True
                zipProc.StartInfo.CreateNoWindow = True
                zipProc.Start()
                zipProc.StandardInput.WriteLine("u")
                zipProc.WaitForExit()
                zipProc.Close()
                System.IO.File.Delete(blankFile)
                PumpMessages()

                Dim coffProc As New System.Diagnostics.Process
                ' coffec.exe gets "-x" and the quoted copy path. Its output is read to the end but
                ' neither traced nor examined.
                Dim cmdSalvage As String = "-x " & """" & tempDoc & """"
                coffProc.StartInfo.FileName = "coffec.exe"
                coffProc.StartInfo.Arguments = cmdSalvage
                coffProc.StartInfo.UseShellExecute = False
                coffProc.StartInfo.RedirectStandardError = True
                coffProc.StartInfo.RedirectStandardInput = True
                coffProc.StartInfo.RedirectStandardOutput = True
                coffProc.StartInfo.CreateNoWindow = True
                coffProc.Start()

                Dim stdOutputC As System.IO.StreamReader = coffProc.StandardOutput
                Dim strStdOutputC As String = stdOutputC.ReadToEnd()

                Dim stdErrorC As System.IO.StreamReader = coffProc.StandardError
                Dim strStdErrorC As String = stdErrorC.ReadToEnd()

                coffProc.WaitForExit()
                coffProc.Close()

                ' The following steps read document.xml from a word folder directly under
                ' strTempFolder, beside tempDoc, so they depend on the salvage step having left
                ' its output there. If it did not, the FileCopy of xmldoc below throws and the
                ' method fails.
                Dim wordDir As String = Path.Combine(strTempFolder, "word")
                Dim xmldoc As String = Path.Combine(wordDir, "document.xml")

                PumpMessages()

                Dim xmlvalProc As New System.Diagnostics.Process
                ' Only this copy is quoted; xmldoc itself stays unquoted for the FileCopy below.
                Dim docXmlPath As String = """" & xmldoc & """"
                xmlvalProc.StartInfo.FileName = "xmlval.exe"
                xmlvalProc.StartInfo.Arguments = docXmlPath
                xmlvalProc.StartInfo.UseShellExecute = False
                xmlvalProc.StartInfo.RedirectStandardError = True
                xmlvalProc.StartInfo.RedirectStandardInput = True
                xmlvalProc.StartInfo.RedirectStandardOutput = True
                xmlvalProc.StartInfo.CreateNoWindow = True
                xmlvalProc.Start()


                Dim stdOutputV As System.IO.StreamReader = xmlvalProc.StandardOutput
                Dim strStdOutputV As String = stdOutputV.ReadToEnd()

                Dim stdErrorV As System.IO.StreamReader = xmlvalProc.StandardError
                Dim strStdErrorV As String = stdErrorV.ReadToEnd()

                TraceMsgBox("xmlValidate output is " & strStdOutputV)
                TraceMsgBox("xmlValidate error is " & strStdErrorV)

                xmlvalProc.WaitForExit()
                xmlvalProc.Close()

                PumpMessages()

                Dim m As Match = Regex.Match(strStdErrorV, "byte [0-9]+")
                Dim position As String = m.ToString
                Dim str As String = DelFromLeft("byte ", position)
                Dim n As Integer
                Integer.TryParse(str, n)

                Dim truncPos As Int32 = System.Convert.ToInt32(n - txtTruncationAmount.Value)
                Dim sTruncPos As String = System.Convert.ToString(truncPos)

                Dim truncProc As New System.Diagnostics.Process
                Dim cmdTrunc As String = docXmlPath & " " & sTruncPos

                truncProc.StartInfo.FileName = "trunc.exe"
                truncProc.StartInfo.Arguments = cmdTrunc
                truncProc.StartInfo.UseShellExecute = False
                truncProc.StartInfo.RedirectStandardError = True
                truncProc.StartInfo.RedirectStandardOutput = True
                truncProc.StartInfo.CreateNoWindow = True
                truncProc.Start()


                Dim stdOutputT As System.IO.StreamReader = truncProc.StandardOutput
                Dim strStdOutputT As String = stdOutputT.ReadToEnd()

                Dim stdErrorT As System.IO.StreamReader = truncProc.StandardError
                Dim strStdErrorT As String = stdErrorT.ReadToEnd()

                TraceMsgBox("Truncate output is " & strStdOutputT)
                TraceMsgBox("Truncate error is " & strStdErrorT)

                truncProc.WaitForExit()
                truncProc.Close()

                PumpMessages()

                Dim xmlRecProc As New System.Diagnostics.Process
                Dim cmdRecover As String = "--recover " & docXmlPath & " -o " & docXmlPath
                xmlRecProc.StartInfo.FileName = "xmllint.exe"
                xmlRecProc.StartInfo.Arguments = cmdRecover
                xmlRecProc.StartInfo.UseShellExecute = False
                xmlRecProc.StartInfo.RedirectStandardError = True
                xmlRecProc.StartInfo.RedirectStandardOutput = True
                xmlRecProc.StartInfo.CreateNoWindow = True
                xmlRecProc.Start()


                Dim stdOutputR As System.IO.StreamReader = xmlRecProc.StandardOutput
                Dim strStdOutputR As String = stdOutputR.ReadToEnd()

                Dim stdErrorR As System.IO.StreamReader = xmlRecProc.StandardError
                Dim strStdErrorR As String = stdErrorR.ReadToEnd()

                TraceMsgBox("XmlRecover output is " & strStdOutputR)
                TraceMsgBox("XmlRecover error is " & strStdErrorR)

                xmlRecProc.WaitForExit()
                xmlRecProc.Close()

                PumpMessages()

                'Copy zip.exe to tempdir
                Dim zipPath As String = Path.Combine(blankDir, "zip.exe")
                FileCopy("zip.exe", zipPath)
                ' As in Method 2, only the recovered body goes into the blank package.
                FileCopy(xmldoc, blankDir & "\word\document.xml")


                ' The result is zipped into the salvaged word folder, which is deleted once the
                ' result is copied out.
                Dim zipdoc As String = wordDir & "\qwr-repaired-" & UpdatedFileName
                Dim cmdZip As String = "-r " & """" & zipdoc & """" & " * -x zip.exe"
                ChDir(blankDir)

                Dim zipProc2 As New System.Diagnostics.Process
                zipProc2.StartInfo.FileName = "zip.exe"
                zipProc2.StartInfo.Arguments = cmdZip
                zipProc2.StartInfo.UseShellExecute = False
                zipProc2.StartInfo.CreateNoWindow = True
                zipProc2.StartInfo.RedirectStandardError = True
                zipProc2.StartInfo.RedirectStandardOutput = True
                zipProc2.Start()


                Dim stdOutput2 As System.IO.StreamReader = zipProc2.StandardOutput
                Dim strStdOutput2 As String = stdOutput2.ReadToEnd()

                Dim stdError2 As System.IO.StreamReader = zipProc2.StandardError
                Dim strStdError2 As String = stdError2.ReadToEnd()

                TraceMsgBox("Zip output is " & strStdOutput2)
                TraceMsgBox("Zip error is " & strStdError2)

                zipProc2.WaitForExit()
                zipProc2.Close()

                PumpMessages()

                ' The result lands at the temp folder root beside the other methods' results,
                ' because wordDir, which holds zipdoc, is deleted below.
                Dim nameOnly As String = Path.GetFileName(zipdoc)
                Dim finalPath As String = Path.Combine(strTempFolder, nameOnly)

                Try
                    FileCopy(zipdoc, finalPath)
                Catch
                    ChDir(startDir)
                    Throw
                End Try

                PumpMessages()

                ChDir(startDir)

                PumpMessages()

                ' There is no repairedZip or extractDir to remove in this method; only the copy,
                ' the salvaged word folder and blankDir are deleted.
                Try
                    System.IO.File.Delete(tempDoc)
                Catch
                End Try

                Try
                    System.IO.Directory.Delete(wordDir, True)
                Catch
                End Try

                Try
                    System.IO.Directory.Delete(blankDir, True)
                Catch
                End Try

                PumpMessages()

                'Open repaired doc
                Me.Text = "Opening..."
                objWordApp = New Microsoft.Office.Interop.Word.ApplicationClass
                PumpMessages()

                Dim objDocument As Microsoft.Office.Interop.Word.Document = objWordApp.Documents.Open(finalPath, OpenAndRepair:=True)
                PumpMessages()

                objWordApp.Visible = True
                bSucceeded = True

            End If
        Catch ex As Exception

            Try
                System.IO.Directory.Delete(strTempFolder)
            Catch

            End Try
            If bSilent Then
                SafeQuitWord(objWordApp)
            Else
                MessageBox.Show(ex.Message)
            End If
        End Try

        UpdateUI(True)
        Return bSucceeded

    End Function

    ''' <summary>
    ''' Follows Method 1 step for step, but between extraction and validation it deletes each
    ''' extracted file that 7z reports with a CRC or data error, except document.xml. The package is
    ''' then repacked from extractDir without those parts before Word opens it with repair.
    ''' Impl_Recover_Auto tries this method second, after Method 1.
    ''' </summary>
    Private Function Impl_Recover_Method_4(ByVal bSilent As Boolean) As Boolean

        Dim bSucceeded As Boolean = False

        Dim objWordApp As Microsoft.Office.Interop.Word.Application = Nothing
        Dim strTempFolder As String = Path.Combine(Path.GetTempPath(), "SavvyRecovery")

        Try
            If String.IsNullOrEmpty(Me.txtInputFile.Text) Then
                SelectFile()
            End If

            If Not String.IsNullOrEmpty(Me.txtInputFile.Text) Then
                UpdateUI(False)

                'Save Document Name and Directory of Document
                Dim fileNameDir As String = Me.txtInputFile.Text
                Dim startDir As String = System.IO.Directory.GetCurrentDirectory()

                Dim infoReader As System.IO.FileInfo

                'get filename from path
                infoReader = New System.IO.FileInfo(fileNameDir)
                Dim newfilename As String = infoReader.Name

                'Replace Spaces in filename with _

                Dim UpdatedFileName As String = newfilename.Trim.Replace(" ", "_")

                'Add zipRepaired- to the beginning of Updated filename
                Dim repairedZipName = "zipRepaired-" & UpdatedFileName & ".zip"

                'Check if temp directory exists
                If System.IO.Directory.Exists(strTempFolder) Then
                Else
                    'Create temporary directory
                    System.IO.Directory.CreateDirectory(strTempFolder)
                End If

                Dim tempDoc As String = strTempFolder & "\" & UpdatedFileName
                'Copy Document to temp directory
                FileCopy(fileNameDir, tempDoc)

                Dim repairedZip As String = strTempFolder & "\" & repairedZipName
                Dim cmdZipFix As String = "-FF """ & tempDoc & """ " & "--out " & """" & repairedZip & """"
                PumpMessages()

                Dim zipProcT As New System.Diagnostics.Process
                zipProcT.StartInfo.FileName = "zip.exe"
                zipProcT.StartInfo.Arguments = cmdZipFix
                zipProcT.StartInfo.UseShellExecute = False
                zipProcT.StartInfo.RedirectStandardError = True
                zipProcT.StartInfo.RedirectStandardInput = True
                zipProcT.StartInfo.RedirectStandardOutput = True
                zipProcT.StartInfo.CreateNoWindow = True
                zipProcT.Start()
                zipProcT.StandardInput.WriteLine("y")

                Dim stdOutputz As System.IO.StreamReader = zipProcT.StandardOutput
                Dim strStdOutputz As String = stdOutputz.ReadToEnd()

                Dim stdErrorz As System.IO.StreamReader = zipProcT.StandardError
                Dim strStdErrorz As String = stdErrorz.ReadToEnd()

                TraceMsgBox("Zip output is " & strStdOutputz)
                TraceMsgBox("Zip error is " & strStdErrorz)

                zipProcT.WaitForExit()
                zipProcT.Close()

                PumpMessages()

                Dim zipRName As String = "zipRepaired-" & UpdatedFileName
                Dim extractDirName As String = DelFromRight(".docx", zipRName)

                Dim extractDir As String = strTempFolder & "\" & extractDirName

                Dim zipProc As New System.Diagnostics.Process
                Dim cmdExtract As String = "x " & """" & repairedZip & """" & " -o" & """" & extractDir & """"
                zipProc.StartInfo.FileName = "7z.exe"
                zipProc.StartInfo.Arguments = cmdExtract
                zipProc.StartInfo.UseShellExecute = False
                zipProc.StartInfo.RedirectStandardError = True
                zipProc.StartInfo.RedirectStandardInput = True
                zipProc.StartInfo.RedirectStandardOutput = True
                zipProc.StartInfo.CreateNoWindow = True
                zipProc.Start()
                zipProc.StandardInput.WriteLine("u")

                Dim stdOutput As System.IO.StreamReader = zipProc.StandardOutput
                Dim strStdOutput As String = stdOutput.ReadToEnd()

                Dim stdError As System.IO.StreamReader = zipProc.StandardError
                Dim strStdError As String = stdError.ReadToEnd()

                TraceMsgBox("7z output is " & strStdOutput)
                TraceMsgBox("7z error is " & strStdError)

                zipProc.WaitForExit()
                zipProc.Close()

                ' The outer Try keeps a failure in the damaged-entry scan from stopping the
                ' recovery; the inner Try does the same for each line.
                Try
                    If Not String.IsNullOrEmpty(strStdOutput) Then
                        Dim results() As String = strStdOutput.Split(System.Environment.NewLine)
                        Dim line As String
                        Dim fileToDelete As String

                        For Each line In results

                            ' 7-Zip reports damaged entries on lines such as "Extracting
                            ' word\media\image1.png  CRC Failed". Stripping the marker words
                            ' leaves the entry path, which is resolved against extractDir. A path
                            ' that is rooted or steps out of extractDir with ".." is left alone.
                            If line.IndexOf("CRC") <> -1 Or line.IndexOf("Data Error") <> -1 Then
                                Try
                                    ' For example, "Extracting  word\document.xml   Data Error"
                                    ' strips to "word\document.xml". That path resolves inside
                                    ' extractDir but is kept by the name test below.
                                    fileToDelete = line.Replace("Extracting", "")
                                    fileToDelete = fileToDelete.Replace("CRC Failed", "")
                                    fileToDelete = fileToDelete.Replace("Data Error", "")
                                    fileToDelete = fileToDelete.Trim()

                                    ' Trim has already removed the padding that 7z puts around the
                                    ' name, so Combine receives a clean relative path.
                                    Dim tmpFPath As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(extractDir, fileToDelete))

                                    ' The trailing separator in the prefix test stops a sibling
                                    ' folder such as zipRepaired-My_File2 from counting as inside
                                    ' zipRepaired-My_File. File.Exists skips folders and names
                                    ' that 7z reported but did not write.
                                    If tmpFPath.StartsWith(System.IO.Path.GetFullPath(extractDir) & System.IO.Path.DirectorySeparatorChar, StringComparison.Ordinal) AndAlso System.IO.File.Exists(tmpFPath) Then
                                        ' document.xml is kept even when damaged, because the
                                        ' validate, truncate and recover steps below work on it.
                                        ' The comparison ignores case and matches that file name
                                        ' in any folder.
                                        If String.Compare(System.IO.Path.GetFileName(tmpFPath), "document.xml", True) <> 0 Then
                                            System.IO.File.Delete(tmpFPath)
                                        End If
                                    End If
                                Catch
                                End Try
                            End If
                        Next
                    End If
                Catch
                End Try

                PumpMessages()

                Dim xmlvalProc As New System.Diagnostics.Process
                Dim docXmlPath As String = """" & extractDir & "\word\document.xml" & """"
                xmlvalProc.StartInfo.FileName = "xmlval.exe"
                xmlvalProc.StartInfo.Arguments = docXmlPath
                xmlvalProc.StartInfo.UseShellExecute = False
                xmlvalProc.StartInfo.RedirectStandardError = True
                xmlvalProc.StartInfo.RedirectStandardInput = True
                xmlvalProc.StartInfo.RedirectStandardOutput = True
                xmlvalProc.StartInfo.CreateNoWindow = True
                xmlvalProc.Start()


                Dim stdOutputV As System.IO.StreamReader = xmlvalProc.StandardOutput
                Dim strStdOutputV As String = stdOutputV.ReadToEnd()

                Dim stdErrorV As System.IO.StreamReader = xmlvalProc.StandardError
                Dim strStdErrorV As String = stdErrorV.ReadToEnd()

                TraceMsgBox("xmlValidate output is " & strStdOutputV)
                TraceMsgBox("xmlValidate error is " & strStdErrorV)

                xmlvalProc.WaitForExit()
                xmlvalProc.Close()

                PumpMessages()

                Dim m As Match = Regex.Match(strStdErrorV, "byte [0-9]+")
                Dim position As String = m.ToString
                Dim str As String = DelFromLeft("byte ", position)
                Dim n As Integer
                Integer.TryParse(str, n)

                Dim truncPos As Int32 = System.Convert.ToInt32(n - txtTruncationAmount.Value)
                Dim sTruncPos As String = System.Convert.ToString(truncPos)

                Dim truncProc As New System.Diagnostics.Process
                Dim cmdTrunc As String = docXmlPath & " " & sTruncPos

                truncProc.StartInfo.FileName = "trunc.exe"
                truncProc.StartInfo.Arguments = cmdTrunc
                truncProc.StartInfo.UseShellExecute = False
                truncProc.StartInfo.RedirectStandardError = True
                truncProc.StartInfo.RedirectStandardOutput = True
                truncProc.StartInfo.CreateNoWindow = True
                truncProc.Start()


                Dim stdOutputT As System.IO.StreamReader = truncProc.StandardOutput
                Dim strStdOutputT As String = stdOutputT.ReadToEnd()

                Dim stdErrorT As System.IO.StreamReader = truncProc.StandardError
                Dim strStdErrorT As String = stdErrorT.ReadToEnd()

                TraceMsgBox("Truncate output is " & strStdOutputT)
                TraceMsgBox("Truncate error is " & strStdErrorT)

                truncProc.WaitForExit()
                truncProc.Close()

                PumpMessages()

                Dim xmlRecProc As New System.Diagnostics.Process
                Dim cmdRecover As String = "--recover " & docXmlPath & " -o " & docXmlPath
                xmlRecProc.StartInfo.FileName = "xmllint.exe"
                xmlRecProc.StartInfo.Arguments = cmdRecover
                xmlRecProc.StartInfo.UseShellExecute = False
                xmlRecProc.StartInfo.RedirectStandardError = True
                xmlRecProc.StartInfo.RedirectStandardOutput = True
                xmlRecProc.StartInfo.CreateNoWindow = True
                xmlRecProc.Start()


                Dim stdOutputR As System.IO.StreamReader = xmlRecProc.StandardOutput
                Dim strStdOutputR As String = stdOutputR.ReadToEnd()

                Dim stdErrorR As System.IO.StreamReader = xmlRecProc.StandardError
                Dim strStdErrorR As String = stdErrorR.ReadToEnd()

                TraceMsgBox("XmlRecover output is " & strStdOutputR)
                TraceMsgBox("XmlRecover error is " & strStdErrorR)

                xmlRecProc.WaitForExit()
                xmlRecProc.Close()

                PumpMessages()

                'Copy zip.exe to tempdir
                Dim zipPath As String = Path.Combine(extractDir, "zip.exe")
                ' zip.exe goes into extractDir here, because this method repacks the extracted
                ' package itself rather than a Blank folder.
                FileCopy("zip.exe", zipPath)


                Dim zipdoc As String = extractDir & "\qwr-repaired-" & UpdatedFileName
                Dim cmdZip As String = "-r " & """" & zipdoc & """" & " * -x zip.exe"
                ChDir(extractDir)

                Dim zipProc2 As New System.Diagnostics.Process
                zipProc2.StartInfo.FileName = "zip.exe"
                zipProc2.StartInfo.Arguments = cmdZip
                zipProc2.StartInfo.UseShellExecute = False
                zipProc2.StartInfo.CreateNoWindow = True
                zipProc2.StartInfo.RedirectStandardError = True
                zipProc2.StartInfo.RedirectStandardOutput = True
                zipProc2.Start()


                Dim stdOutput2 As System.IO.StreamReader = zipProc2.StandardOutput
                Dim strStdOutput2 As String = stdOutput2.ReadToEnd()

                Dim stdError2 As System.IO.StreamReader = zipProc2.StandardError
                Dim strStdError2 As String = stdError2.ReadToEnd()

                TraceMsgBox("Zip output is " & strStdOutput2)
                TraceMsgBox("Zip error is " & strStdError2)

                zipProc2.WaitForExit()
                zipProc2.Close()

                PumpMessages()

                Dim nameOnly As String = Path.GetFileName(zipdoc)
                Dim finalPath As String = Path.Combine(strTempFolder, nameOnly)

                Try
                    FileCopy(zipdoc, finalPath)
                Catch
                    ChDir(startDir)
                    Throw
                End Try

                PumpMessages()

                ChDir(startDir)

                Try
                    System.IO.File.Delete(repairedZip)
                Catch
                End Try

                PumpMessages()

                Try
                    System.IO.File.Delete(tempDoc)
                Catch
                End Try

                Try
                    System.IO.Directory.Delete(extractDir, True)
                Catch
                End Try

                PumpMessages()

                'Open repaired doc
                Me.Text = "Opening..."
                objWordApp = New Microsoft.Office.Interop.Word.ApplicationClass
                PumpMessages()

                Dim objDocument As Microsoft.Office.Interop.Word.Document = objWordApp.Documents.Open(finalPath, OpenAndRepair:=True)
                PumpMessages()

                objWordApp.Visible = True
                bSucceeded = True

            End If
        Catch ex As Exception

            Try
                System.IO.Directory.Delete(strTempFolder)
            Catch

            End Try
            If bSilent Then
                SafeQuitWord(objWordApp)
            Else
                MessageBox.Show(ex.Message)
            End If
        End Try

        UpdateUI(True)
        Return bSucceeded

    End Function

    ''' <summary>
    ''' Removes sChars from the end of sLine by reversing both strings, removing from the left and
    ''' reversing back. When sLine does not contain sChars, the line comes back unchanged:
    ''' "zipRepaired-Report.docm" has no ".docx", so its extract folder keeps the full name, ".docm"
    ''' included.
    ''' </summary>
    Function DelFromRight(ByVal sChars As String, ByVal sLine As String) As String

        sLine = ReverseString(sLine)
        sChars = ReverseString(sChars)
        sLine = DelFromLeft(sChars, sLine)
        Return ReverseString(sLine)

    End Function

    ''' <summary>
    ''' If sChars occurs anywhere in sLine, walks sChars one character at a time and cuts sLine just
    ''' after the first occurrence of each character. This removes the match and what precedes it
    ''' when those characters do not appear earlier in the line. For "at byte 57" with "byte ", 'b'
    ''' leaves "yte 57", then 'y', 't', 'e' and the space leave "57".
    ''' </summary>
    Public Function DelFromLeft(ByVal sChars As String, ByVal sLine As String) As String

        ' InStr is 1-based and returns 0 when the text is absent, so an empty sLine or a missing
        ' sChars returns the line untouched.
        If InStr(sLine, sChars) > 0 Then

            For I As Integer = 1 To Len(sChars)

                Dim t1 As String = Mid(sChars, I, 1)
                sLine = Mid(sLine, InStr(sLine, t1) + 1)

            Next

        End If

        Return sLine

    End Function

    ''' <summary>
    ''' Builds the reversed string one character at a time with Mid, from the last character to the
    ''' first. "abc" gives "cba", and an empty input gives an empty string.
    ''' </summary>
    Public Function ReverseString(ByVal InputString As String) As String

        Dim I As Long
        Dim j As Long
        Dim RevString As String = ""

        j = Len(InputString)
        For I = j To 1 Step -1
            Dim t As String = Mid(InputString, I, 1)
            RevString = RevString + t
        Next I
        Return RevString

    End Function

    ''' <summary>
    ''' Uses a blocking MsgBox, so with traces on, each tool step waits until its box is dismissed.
    ''' </summary>
    Public Sub TraceMsgBox(ByVal strMessage As String)

        If _bShowTraces Then
            MsgBox(strMessage)
        End If

    End Sub

#End Region

#Region " Worker Thread Functions "

    ''' <summary>
    ''' Hands a Word instance to the background worker so that Quit runs off the UI thread; Nothing
    ''' is ignored. While the worker is still quitting an earlier instance, the UI thread sleeps in
    ''' one-second steps, because RunWorkerAsync throws on a busy worker. Any error is swallowed, so
    ''' a failed quit shows no message during silent recovery.
    ''' </summary>
    Private Sub SafeQuitWord(ByVal objWordApp As Microsoft.Office.Interop.Word.Application)

        Try
            If objWordApp IsNot Nothing Then
                ' Wait for worker if busy
                While _worker.IsBusy
                    System.Threading.Thread.Sleep(1000)
                End While
                ' Run worker to quit Word
                _worker.RunWorkerAsync(objWordApp)
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread with the instance passed through RunWorkerAsync. Quit(False)
    ''' closes Word without saving open documents, and any COM error is ignored.
    ''' </summary>
    Private Sub worker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _worker.DoWork

        Try
            Dim objWordApp As Microsoft.Office.Interop.Word.Application
            objWordApp = CType(e.Argument, Microsoft.Office.Interop.Word.Application)
            objWordApp.Quit(False)
        Catch
        End Try

    End Sub

#End Region

End Class
