Imports System.IO
Imports DORLAZAInterfacesVB
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Windows.Media.Effects

Partial Public Class InventorDrawing
    Inherits System.Windows.Window
    Implements System.Windows.Forms.IWin32Window

    Dim mFilelocation As String
    Dim mInv As CApplication
    Dim mFilename As String
    Dim mFileTitle As String
    Dim mApp As IATVApp
    Private ReadOnly _handle As System.IntPtr
    Private mTimer As DispatcherTimer

    Private WithEvents mBGWork As System.ComponentModel.BackgroundWorker

    ' Inventor application object.
    Dim InventorApp As Inventor.Application
    Private mPrefixText As String

    Public Sub New(ByVal handle As IntPtr)
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()
        ' The owner handle is returned through IWin32Window so the folder browser opens as a
        ' child of the caller's window. The parameterless constructor leaves it zero.
        _handle = handle
        Call InitialTimer()
        mBGWork = New BackgroundWorker
        mBGWork.WorkerReportsProgress = True
        ' Cancellation stays off until a run starts, because CloseCleanUp treats it as the
        ' run-in-progress flag.
        mBGWork.WorkerSupportsCancellation = False
    End Sub

    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()
        Call InitialTimer()
        mBGWork = New BackgroundWorker
        mBGWork.WorkerReportsProgress = True
        btnCancel.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Assign value to the Handle property of this object that implement the System.Windows.Forms.IWin32Window interface
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Private ReadOnly Property Handle As System.IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Handle = _handle
        End Get
    End Property

    ''' <summary>
    ''' Background worker that creates the Inventor drawings.
    ''' </summary>
    Public ReadOnly Property BGWorker As BackgroundWorker
        Get
            BGWorker = mBGWork
        End Get
    End Property

    ''' <summary>
    ''' Current prefix text for the drawing files.
    ''' </summary>
    Public ReadOnly Property TextBoxPrefixValue As String
        Get
            TextBoxPrefixValue = mPrefixText
        End Get
    End Property

    ''' <summary>
    ''' Function is called to open Inventor drawing program.
    ''' </summary>
    ''' <param name="objInv"></param>
    ''' <param name="sCallingProgram"></param>
    ''' <param name="sBexName">Name of file BEX to load Exchanger geometry from.</param>
    ''' <param name="sBjtName">Name of JaldeVik Toolbox used for picking lines including
    '''                             nonstandard tubes</param>
    ''' <remarks></remarks>
    Public Sub ShowMe(ByRef objInv As CApplication,
                      ByRef sCallingProgram As String,
                      ByRef sBexName As String,
                      ByRef sBjtName As String)

        ' A BJT name takes precedence. The BEX name is used only when sBjtName is empty.
        Dim sFileName As String = sBjtName
        If sBjtName = "" Then
            sFileName = sBexName
        End If
        Me.mInv = objInv

        Try
            ' Shows the clock right away, because the timer's first tick comes a second later.
            SetStatusBar(1, DateTime.Now.ToString("t"))

            If sFileName <> "" Then
                mFilename = sFileName
                ' Replaces the last three characters with BEX whatever the extension, e.g.
                ' "C:\Jobs\E101.BJT" becomes "C:\Jobs\E101.BEX". A name shorter than three
                ' characters throws here.
                mFilename = sFileName.Substring(0, sFileName.Length - 3) + "BEX"
                Call Me.ParseFilename(mFilename, sCallingProgram)
            End If
            ' mApp must have been set through SetApp before ShowMe, or this throws. mInv.Hex
            ' is replaced only when the stored object is an engExchanger; otherwise it keeps
            ' its value.
            If Not mApp.Objects("BEXStructure") Is Nothing Then
                If Not mApp.Objects("BEXStructure").Value Is Nothing Then
                    If TypeOf mApp.Objects("BEXStructure").Value Is ATVBEXStructure.engExchanger Then
                        mInv.Hex = CType(mApp.Objects("BEXStructure").Value, ATVBEXStructure.engExchanger)
                    End If
                End If
            End If
            ' Blocks until the dialog closes, and the worker is disposed only after that.
            Me.ShowDialog()
            BGWorker.Dispose()
        Catch ex As Exception
            Throw New Exception("Encounter exception in InventorDrawing.ShowMe() function", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Function to set the text for an item in a StatusBar.
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="content"></param>
    Public Sub SetStatusBar(index As Integer, content As String)
        ' In the XAML, index 0 is the left progress item and 1 is the right-aligned clock.
        ' Higher indexes are ignored, and a negative one throws.
        If index <= 1 Then
            Dim objItem As System.Windows.Controls.Primitives.StatusBarItem
            objItem = sBar.Items(index)
            If Not objItem Is Nothing Then
                objItem.Content = content
            End If
        End If
    End Sub

    ''' <summary>
    ''' Function to get filename (without extension) of file to be created.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks> Called by CApplication.mfilenaem;  return sFilenameprefix + filename</remarks>
    Public Function GetFilePrefix() As String
        ' CheckFileLocation removes the trailing backslash from mFilelocation, so exactly one
        ' separator is added here. A Nothing prefix concatenates as empty, giving "C:\Out\".
        GetFilePrefix = mFilelocation + "\" + mPrefixText
    End Function

    ''' <summary>
    ''' Utility function to get filename (without extension) of file to be created.
    ''' </summary>
    ''' <param name="Node"></param>
    ''' <returns></returns>
    ''' <remarks>Used by CTreeNode.CreateItem; Called by CApplication.mfilename, mtitle;
    ''' return sdrive + sdir + sselectdtitle + sprefix</remarks>
    Public Function GetFilename(ByRef Node As CTreeNode)

        Dim iIndex As Integer
        Dim sReturnString As String = ""

        If Node Is Nothing Then
            GetFilename = sReturnString
            Return GetFilename
        End If
        Try
            ' The part name is the text after the first comma and the one character that
            ' follows it. For example, Title "Shell, Front head" with prefix "E101" and
            ' location "C:\Out" gives "C:\Out\E101 Front head". A title whose only comma is
            ' its last character makes Substring throw.
            iIndex = Node.Title.IndexOf(",")
            If iIndex >= 0 Then
                ' Before the first UpdateName the prefix is Nothing, and the name is just the
                ' location plus the part.
                If (mPrefixText Is Nothing) Then
                    sReturnString = mFilelocation + "\" + Node.Title.Substring(iIndex + 2)
                Else
                    sReturnString = mFilelocation + "\" + mPrefixText.Trim() + " " +
                                    Node.Title.Substring(iIndex + 2)
                End If
            Else
                ' A title without a comma yields an empty name.
                sReturnString = ""
            End If
        Catch ex As Exception
            Throw New Exception("Encounter exception in InventorDrawing.GetFilename() function", ex)
        End Try
        GetFilename = sReturnString
    End Function

    ''' <summary>
    ''' Function to updates the text for the first item in the treeview with the text currently in the txtPrefix control.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateName()
        If twList.Items.Count > 0 Then
            Dim parent As CTreeNode = twList.Items(0)
            If Not parent Is Nothing Then
                ' The text is cached so filename builders read a plain string instead of the
                ' TextBox. It is captured only when the tree has a root node; otherwise the
                ' previous value stays.
                mPrefixText = txtPrefix.Text
                parent.UpdateText(txtPrefix.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Function to assign value for the Objects object
    ''' </summary>
    ''' <param name="pApp"></param>
    ''' <remarks></remarks>
    Public Sub SetApp(ByRef pApp As IATVApp)
        mApp = pApp
    End Sub

    ''' <summary>
    ''' Function to parse file name
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <param name="sCallingProgram"></param>
    ''' <remarks></remarks>
    Private Sub ParseFilename(ByRef sFileName As String, ByRef sCallingProgram As String)
        Dim iPos As Integer
        Dim sTemp As String
        Dim sDir As String = ""

        ' An empty name locks every input, so nothing can be created without an exchanger
        ' file.
        If sFileName = "" Then
            ' disable all the enterance
            txtPrefix.IsEnabled = False
            txtFileLocation.IsEnabled = False
            btnCreate.IsEnabled = False
            btnBrowser.IsEnabled = False
            btnCancel.IsEnabled = False
            Exit Sub
        Else
            ' Enable all the enterance
            txtPrefix.IsEnabled = True
            txtFileLocation.IsEnabled = True
            btnCreate.IsEnabled = True
            btnBrowser.IsEnabled = True
            btnCancel.IsEnabled = False
        End If

        Try
            ' extract the directory
            iPos = sFileName.LastIndexOf("\")
            If iPos >= 0 Then
                sTemp = sFileName.Substring(iPos + 1)
                sDir = sFileName.Substring(0, iPos) + "\"
            Else
                sTemp = sFileName
            End If

            ' Extract the file Title
            If sTemp.IndexOf(".") >= 0 Then
                sTemp = sTemp.Substring(0, sTemp.IndexOf("."))
            End If
            mFileTitle = sTemp

            ' display the default drawing file name and drawing file location
            txtPrefix.Text = sTemp
            ' For example, "C:\Jobs\E101.BEX" called from "SA" gives prefix "E101" and
            ' location "C:\Jobs\E101_SA". Without a directory part the location is relative,
            ' e.g. "E101_SA".
            txtFileLocation.Text = sDir + mFileTitle + "_" + sCallingProgram
        Catch ex As Exception
            Throw New Exception("Encounter exception in InventorDrawing.ParseFilename function", ex)
        End Try
    End Sub

    Private Sub EnableCreate()
        '  Enables Create button when at least one inventor option is selected.
        If twList.Items.Count > 0 Then
            Dim parent As CTreeNode = twList.Items(0)
            If Not parent Is Nothing Then
                ' Create is enabled only while the root reports a selection. With no root node
                ' the button is left as it is.
                If parent.IsExistedSelected Then
                    btnCreate.IsEnabled = True
                Else
                    btnCreate.IsEnabled = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Function to check if file location is valid or not
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckFileLocation() As Boolean
        Try
            If txtFileLocation.Text.Trim.Length <= 0 Then
                MsgBox("Enter file directory")
                CheckFileLocation = False
                Exit Function
            End If

            'create directory if not exist
            If Not Directory.Exists(txtFileLocation.Text.Trim) Then
                Directory.CreateDirectory(txtFileLocation.Text.Trim)
            End If

            mFilelocation = txtFileLocation.Text.Trim
            ' Only one trailing backslash is removed, because GetFilename and GetFilePrefix
            ' add their own.
            If mFilelocation.EndsWith("\") Then
                mFilelocation = mFilelocation.Substring(0, mFilelocation.Length - 1)
            End If
            mFilelocation = mFilelocation.Trim
            CheckFileLocation = True
        Catch ex As Exception
            MsgBox("Specified file directory cannot be accessed")
            CheckFileLocation = False
        End Try
    End Function

    ''' <summary>
    ''' Function to initialize timer
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitialTimer()
        mTimer = New DispatcherTimer
        ' Ticks once a second. The "t" short-time format shows minutes only, so most ticks
        ' write the same text.
        mTimer.Interval = New TimeSpan(0, 0, 1)
        mTimer.IsEnabled = True
        AddHandler mTimer.Tick, AddressOf mTimer_Tick
        mTimer.Start()
    End Sub

    ''' <summary>
    ''' Close the form
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Me.Close()

    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs)
        mInv = Nothing
        mApp = Nothing
    End Sub

    ''' <summary>
    ''' Browse for the location of the Inventor drawings
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnBrowser_Click(sender As Object, e As RoutedEventArgs)

        Dim dlg As New System.Windows.Forms.FolderBrowserDialog
        dlg.ShowNewFolderButton = False
        dlg.Description = "Browse location for Inventor drawings"
        Dim result As System.Windows.Forms.DialogResult = dlg.ShowDialog(Me)
        If result = System.Windows.Forms.DialogResult.OK Then
            txtFileLocation.Text = dlg.SelectedPath
        End If

    End Sub

    Private Sub chkSelectAll_Checked(sender As Object, e As RoutedEventArgs)
        Try
            If twList.Items.Count > 0 Then
                Dim parent As CTreeNode = twList.Items(0)
                If parent Is Nothing Then
                    Return
                End If
                ' Clearing the other box first raises its Unchecked event, which runs
                ' UncheckAllNodes and clears the tree. Only then does SelectAll apply, so the
                ' two choices never mix. If the other box is already clear, no event fires.
                chkSelectAllButTubes.IsChecked = False
                parent.SelectAll(chkSelectAll.IsChecked.Value)
            End If
            ' Re-enables Create, which UncheckAllNodes may have just disabled through the line
            ' above.
            btnCreate.IsEnabled = True
        Catch ex As Exception
            Throw New Exception("Encounter error when change the SelectAll check box status", ex)
        End Try
    End Sub

    Private Sub chkSelectAllButTubes_Checked(sender As Object, e As RoutedEventArgs)
        Try
            If twList.Items.Count > 0 Then
                Dim parent As CTreeNode = twList.Items(0)
                If parent Is Nothing Then
                    Return
                End If
                ' Same order as in chkSelectAll_Checked: clearing chkSelectAll first clears
                ' the tree through UncheckAllNodes, and then the selection without tubes is
                ' applied.
                chkSelectAll.IsChecked = False
                parent.SelectAllButTubes(chkSelectAllButTubes.IsChecked.Value)
            End If
            btnCreate.IsEnabled = True
        Catch ex As Exception
            Throw New Exception("Encounter error when change the status of the SelectAll check box", ex)
        End Try
    End Sub

    Private Sub UncheckAllNodes(sender As Object, e As RoutedEventArgs)
        Try
            If twList.Items.Count > 0 Then
                Dim parent As CTreeNode = twList.Items(0)
                If parent Is Nothing Then
                    Return
                End If
                parent.SelectAll(False)
            End If
            ' Unchecking either select-all box clears the whole tree, so Create stays disabled
            ' until something is picked again.
            btnCreate.IsEnabled = False
        Catch ex As Exception
            Throw New Exception("Encounter error when Unchecking Select All or Select all but tubes", ex)
        End Try

    End Sub


    Private Sub InventorCheckBox_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            Dim node As CTreeNode
            Dim cb As System.Windows.Controls.CheckBox
            cb = TryCast(sender, System.Windows.Controls.CheckBox)
            If Not cb Is Nothing Then
                ' The box's DataContext is the tree node it shows. This handler serves both
                ' Checked and Unchecked, so the node takes the box's current state.
                node = cb.DataContext
                If Not node Is Nothing Then
                    node.SelectAll(cb.IsChecked.Value)
                End If
            End If
            Call Me.EnableCreate()
        Catch ex As Exception
            Throw New Exception("Encounter error when change the status of check box in treeview", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Open exchanger geometry file
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    Private Sub cmdOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Try
            Dim dlg As New System.Windows.Forms.OpenFileDialog
            dlg.Title = "Open"
            dlg.Filter = "JALDEVIK Exchanger Geometry File (*.BEX)|*.BEX"
            dlg.ShowDialog()

            Dim hex As ATVBEXStructure.engExchanger
            Dim sFileName As String = dlg.FileName
            ' A cancelled dialog returns an empty name and leaves the current exchanger
            ' untouched.
            If (sFileName Is Nothing Or sFileName.Length = 0) Then
                Exit Sub
            End If

            Call Me.ParseFilename(sFileName, "SA")

            hex = New ATVBEXStructure.engExchanger
            hex.BexFilename = sFileName
            mInv.Hex = hex
            hex = Nothing
        Catch ex As Exception
            Throw New Exception("Encounter exception in InventorDrawing.cmdOpen_Click() function", ex)
        End Try
    End Sub


    Private Sub mTimer_Tick()
        SetStatusBar(1, DateTime.Now.ToString("t"))
    End Sub

#Region "Background Worker and Controls"

    ''' <summary>
    ''' Doing the heavy lifing here, this opens inventor and other tasks, while the form thread continues to handle the UI
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mBGWork_DoWork(sender As Object, e As DoWorkEventArgs) Handles mBGWork.DoWork
        mInv.CreateExchanger()
    End Sub


    ''' <summary>
    ''' Final clean up, re-enabling and disabling controls.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mBGWork_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles mBGWork.RunWorkerCompleted

        ' A failed run is reported; a cancelled one quit Inventor on purpose.
        If e.Error IsNot Nothing AndAlso Not mBGWork.CancellationPending Then
            MsgBox("Can not create the models: " & e.Error.GetBaseException().Message, MsgBoxStyle.Critical)
        End If
        ' Unlocks the inputs and re-enables Create whatever the tree selection is.
        Call Me.ToggleButtonsOnRun(False)

        If twList.Items.Count > 0 Then
            Dim parent As CTreeNode = twList.Items(0)
            If Not parent Is Nothing Then
                parent.Toggle_AllCheckable(True)
            End If
        End If

        Call Me.SetStatusBar(0, "")

    End Sub

    Private Sub mBGWork_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles mBGWork.ProgressChanged
        ' UserState must carry a non-null message, or a progress report throws here.
        Call Me.SetStatusBar(0, e.UserState.ToString)
    End Sub

    Private Sub btnClose_Click_1(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        ' Close raises Closing, which calls CloseCleanUp again. The cleared flag makes that
        ' second call do nothing.
        CloseCleanUp()
        Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        CloseCleanUp()
        ToggleButtonsOnRun(False)
    End Sub

    ''' <summary>
    ''' Closing the window also goes through CloseCleanUp, so closing during a run quits
    ''' Inventor. The clock stops with the window.
    ''' </summary>
    Private Sub InventorDrawing_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles MyBase.Closing
        mTimer.Stop()
        CloseCleanUp()
    End Sub

    ''' <summary>
    ''' Cleans up and closes inventor, cancels the backgroundworker
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CloseCleanUp()
        ' WorkerSupportsCancellation doubles as the run-in-progress flag, and only
        ' ToggleButtonsOnRun(True) sets it. Clearing it at the end makes repeat calls do
        ' nothing.
        If mBGWork.WorkerSupportsCancellation = True Then
            ' CancelAsync only sets CancellationPending. Quitting Inventor below is what acts
            ' on the running application.
            mBGWork.CancelAsync()
            If Not IsNothing(InventorApp) Then
                InventorApp.Quit()
            End If
            btnCancel.IsEnabled = False
            mBGWork.WorkerSupportsCancellation = False
        End If
    End Sub

    ''' <summary>
    ''' Toggles the buttons when the inventor drawings are being created on a background process
    ''' </summary>
    ''' <param name="isRunning"></param>
    ''' <remarks></remarks>
    Private Sub ToggleButtonsOnRun(ByVal isRunning As Boolean)
        If isRunning Then
            mBGWork.WorkerSupportsCancellation = True
            btnCancel.IsEnabled = True
            txtFileLocation.IsReadOnly = True
            btnBrowser.IsEnabled = False
            txtPrefix.IsReadOnly = True
            chkSelectAllButTubes.IsHitTestVisible = False
            chkSelectAll.IsHitTestVisible = False
        ElseIf Not isRunning Then
            mBGWork.WorkerSupportsCancellation = False
            txtFileLocation.IsReadOnly = False
            btnCancel.IsEnabled = False
            btnBrowser.IsEnabled = True
            txtPrefix.IsReadOnly = False
            btnCreate.IsEnabled = True
            chkSelectAllButTubes.IsHitTestVisible = True
            chkSelectAll.IsHitTestVisible = True
        End If
    End Sub


#End Region

    Private Sub btnCreate_Click(sender As Object, e As RoutedEventArgs) Handles btnCreate.Click

        If CheckFileLocation() = False Then
            Return
        End If

        btnCreate.IsEnabled = False
        twList.Focus()
        Call Me.SetStatusBar(0, "Launching Inventor, please wait...")

        Dim launchWorker As New BackgroundWorker
        ' Inventor is launched on a separate worker so the dialog stays responsive. Any
        ' exception is swallowed and leaves InventorApp Nothing, and the completed handler
        ' reports that as a launch failure.
        AddHandler launchWorker.DoWork, Sub(dwsender, dwe)
                                            Try
                                                InventorApp = mInv.LaunchInventor
                                                If IsNothing(InventorApp) Then
                                                    btnCreate.IsEnabled = True
                                                    Call Me.SetStatusBar(0, "")
                                                    Cursor = Cursors.Arrow
                                                End If
                                            Catch ex As Exception
                                                'so that the app just exits gracefully
                                            End Try
                                        End Sub
        ' Runs on the UI thread because launchWorker was started from it, so controls can be used
        ' here.
        AddHandler launchWorker.RunWorkerCompleted, Sub(rwsender, rwe)
                                                        ' A dialog closed while Inventor was launching
                                                        ' starts no run, and quits that Inventor.
                                                        If Not IsVisible Then
                                                            If Not IsNothing(InventorApp) Then InventorApp.Quit()
                                                            Return
                                                        End If
                                                        If IsNothing(InventorApp) Then
                                                            btnCreate.IsEnabled = True
                                                            Call Me.SetStatusBar(0, "")
                                                            Cursor = Cursors.Arrow
                                                            MsgBox("Can not launch Inventor!", MsgBoxStyle.Critical) 'Doing it here, so that we can launch msgbox on the Right Form Thread
                                                            Return
                                                        End If

                                                        ' Inputs are locked and cancellation is enabled
                                                        ' before the drawing run starts, so the prefix and
                                                        ' folder cannot change while files are being named.
                                                        Call Me.ToggleButtonsOnRun(True)

                                                        If twList.Items.Count > 0 Then
                                                            Dim parent As CTreeNode = twList.Items(0)
                                                            If Not parent Is Nothing Then
                                                                parent.Toggle_AllCheckable(False)
                                                            End If
                                                        End If

                                                        ' mBGWork starts only after Inventor has launched.
                                                        mBGWork.RunWorkerAsync()


                                                    End Sub
        launchWorker.RunWorkerAsync()
    End Sub
End Class
