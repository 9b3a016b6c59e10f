' Form1 as the program joins it, on a drive table of each test's own; a timer answers the modal
' message boxes and file dialogs that Form1 raises, as a user would.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so every test gets its own random
    ''' directory, drive table, disk file and image path.
    ''' </summary>
    Private ReadOnly sDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    Private ReadOnly sTable As String = Path.Combine(sDir, "drives")
    Private ReadOnly sDisk As String = Path.Combine(sDir, "a.img")
    Private ReadOnly sImage As String = Path.Combine(sDir, "snap.fss")
    Private ReadOnly sMessages As New List(Of String)
    Private ReadOnly tmrAnswer As New Timer With {.Interval = 100}
    Private frm As Form1
    ' The file name given to a file dialog; Nothing cancels it.
    Private sAnswer As String

    Public Sub New()
        ' GetInstances reads this variable on every call, so it must be set before any Form1 is
        ' built; the table file itself is written only in Open.
        Environment.SetEnvironmentVariable("WIN32_DRIVES", sTable)
        AddHandler tmrAnswer.Tick, AddressOf AnswerDialogs
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tmrAnswer.Dispose()
        frm.Dispose()
        Directory.Delete(sDir, True)
    End Sub

    Private Sub Open(ByVal ParamArray sDrives() As String)
        ' Each argument becomes one line "DeviceID DriveType file"; GetInstances splits on spaces
        ' and tabs, keeps the first two fields and skips shorter lines.
        File.WriteAllLines(sTable, sDrives)
        ' The timer must run before Form1 is built and shown, since a modal box raised then blocks
        ' until AnswerDialogs closes it; Timer ticks still arrive inside a modal loop.
        tmrAnswer.Start()
        frm = New Form1
        frm.Show()
    End Sub

    Private Function Find(Of T As Control)(ByVal sName As String) As T
        ' Only direct children of the form are searched; a missing name gives Nothing, and a
        ' control of another type makes CType throw.
        Return CType(frm.Controls(sName), T)
    End Function

    Private Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs)
        ' ToList takes a snapshot, because closing a form changes Application.OpenForms while it
        ' is being walked.
        For Each dlg As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot frm).ToList()
            ' A form carrying a non-public instance field msgbox_text is treated as a message box:
            ' its text is recorded for the asserts, then it is closed.
            Dim fldText = dlg.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If fldText IsNot Nothing Then
                sMessages.Add(CStr(fldText.GetValue(dlg)))
                dlg.Close()
                Continue For
            End If
            Dim controls = dlg.Controls.Cast(Of Control)()
            ' Any other form is treated as a file dialog. First throws if it has no matching
            ' button or editable combo box.
            If sAnswer Is Nothing Then
                controls.OfType(Of Button).First(Function(b) b.Text = "Cancel").PerformClick()
            Else
                controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = sAnswer
                controls.OfType(Of Button).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
            End If
        Next
    End Sub

    ' A whole disk's worth of bytes, none of them alike by chance.
    Private Shared Function DiskBytes() As Byte()
        ' An upper bound of 1474559 gives 1474560 bytes; seed 7 yields the same bytes on every
        ' run.
        Dim bDisk(1474559) As Byte
        Call New Random(7).NextBytes(bDisk)
        Return bDisk
    End Function

    Private Sub Create(ByVal sDirection As String)
        ' The first call opens Form1 with one removable drive A: backed by sDisk; a second call in
        ' the same test reuses that form.
        If frm Is Nothing Then Open("A: 2 " & sDisk)
        Find(Of RadioButton)(sDirection).Checked = True
        Find(Of Button)("btnCreate").PerformClick()
    End Sub

    <Fact>
    Public Sub ListsOnlyRemovableDrivesAndSelectsTheFirst()
        Open("C: 3 /", "A: 2 " & sDisk, "B: 2 " & sDisk)
        Dim cbo = Find(Of ComboBox)("cboFloppy")
        Assert.Equal({"A:", "B:"}, cbo.Items.Cast(Of String)())
        Assert.Equal("A:", cbo.Text)
        Assert.True(Find(Of Button)("btnCreate").Enabled)
        Assert.Empty(sMessages)
    End Sub

    <Fact>
    Public Sub WithoutFloppyDriveSaysSoAndDisablesCreate()
        Open("C: 3 /")
        Assert.Equal({"This program cannot function without a floppy drive."}, sMessages)
        Assert.False(Find(Of Button)("btnCreate").Enabled)
    End Sub

    <Fact>
    Public Sub DiskToImageSavesTheDisksExactBytes()
        Dim bDisk As Byte() = DiskBytes()
        File.WriteAllBytes(sDisk, bDisk)
        sAnswer = sImage
        Create("rdoDiskImage")
        Assert.Equal(bDisk, File.ReadAllBytes(sImage))
        Assert.Empty(sMessages)
        Assert.True(Find(Of Button)("btnCreate").Enabled)
        Assert.Equal(0, Find(Of ProgressBar)("ProgressBar1").Value)
    End Sub

    <Fact>
    Public Sub ImageToDiskWritesTheImagesExactBytes()
        Dim bImage As Byte() = DiskBytes()
        File.WriteAllBytes(sImage, bImage)
        ' The disk starts as zeros of the same length, so every byte the copy writes must change
        ' it.
        File.WriteAllBytes(sDisk, New Byte(1474559) {})
        sAnswer = sImage
        Create("rdoImageDisk")
        Assert.Equal(bImage, File.ReadAllBytes(sDisk))
        Assert.Empty(sMessages)
    End Sub

    <Fact>
    Public Sub EmptyDriveSaysBadDiskAndTheImageHoldsNothing()
        ' sDisk is never written here, so drive A: has no backing file.
        sAnswer = sImage
        Create("rdoDiskImage")
        Assert.Equal({"Bad Disk or No Disk in Drive."}, sMessages)
        Assert.Equal(0, New FileInfo(sImage).Length)
        Assert.True(Find(Of Button)("btnCreate").Enabled)
    End Sub

    <Fact>
    Public Sub CancelledDialogWritesNothing()
        Dim bDisk As Byte() = DiskBytes()
        File.WriteAllBytes(sDisk, bDisk)
        ' sAnswer stays Nothing, so both dialogs are cancelled: the disk keeps its bytes and no
        ' image file appears.
        Create("rdoImageDisk")
        Create("rdoDiskImage")
        Assert.Equal(bDisk, File.ReadAllBytes(sDisk))
        Assert.Equal({sDisk, sTable}, Directory.GetFiles(sDir).OrderBy(Function(f) f))
        Assert.Empty(sMessages)
    End Sub
End Class
