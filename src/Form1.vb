' Copies a floppy disk to an image file and writes an image file back to a floppy, working on the
' raw drive through kernel32 calls. At load, a WMI query fills cboFloppy with drives of type 2,
' and the radio buttons pick the direction when btnCreate is clicked. Either direction opens the
' chosen drive as a raw device and moves 80 chunks of 18432 bytes between it and a FileStream,
' which is 1,474,560 bytes in all. During a transfer btnCreate is disabled and the progress bar
' counts chunks.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Management

Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Variables "
    'Create Disk API
    Private Declare Function CreateFile Lib "kernel32" Alias "CreateFileA" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDistribution As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As IntPtr
    ''' <summary>
    ''' The buffer is passed by value as a Byte array, and the native call fills it in place. The
    ''' byte count comes back through the ByRef argument.
    ''' </summary>
    Private Declare Function ReadFile Lib "kernel32" (ByVal hFile As IntPtr, ByVal lpBuffer As Byte(), ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByVal lpOverlapped As IntPtr) As Integer
    Private Declare Function WriteFile Lib "kernel32" (ByVal hFile As IntPtr, ByVal lpBuffer As Byte(), ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByVal lpOverlapped As IntPtr) As Integer
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As IntPtr) As Long
    Private Const GENERIC_READ As Integer = &H80000000
    Private Const GENERIC_WRITE As Integer = &H40000000
    Private Const OPEN_EXISTING As Integer = 3
    Private Const FILE_SHARE_READ As Integer = 1
    Private Const FILE_SHARE_WRITE As Integer = 2
    Private Const FILE_ATTRIBUTE_NORMAL As Integer = &H80
    ''' <summary>
    ''' This flag makes each read and write go straight to the device instead of through the system
    ''' cache.
    ''' </summary>
    Private Const FILE_FLAG_NO_BUFFERING As Integer = &H20000000
#End Region

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The form is shown before the WMI query runs, so the window is visible while the query
        ' works and behind any message box that follows.
        Me.Show()
        DetectFloppyDrives()
    End Sub

    Private Sub DetectFloppyDrives()
        Dim MngClass As New ManagementClass("Win32_LogicalDisk")
        Dim objInstances As ManagementObjectCollection = MngClass.GetInstances
        For Each mo As ManagementObject In objInstances
            ' Drive type is compared as text, and only type 2 devices are listed.
            If mo("drivetype").ToString = "2" Then
                cboFloppy.Items.Add(mo("deviceid"))
            End If
        Next
        ' With no drive listed, nothing is selected and the button stays off, so neither transfer
        ' can start.
        If cboFloppy.Items.Count = 0 Then
            btnCreate.Enabled = False
            MsgBox("This program cannot function without a floppy drive.", MsgBoxStyle.Information)
            Exit Sub
        End If
        cboFloppy.SelectedIndex = 0
    End Sub

    Private Sub btnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreate.Click
        If rdoDiskImage.Checked = True Then
            CreateImage()
        ElseIf rdoImageDisk.Checked = True Then
            CreateDisk()
        Else
            MsgBox("Wierd error occurred.")
            Exit Sub
        End If
    End Sub

    Private Sub CreateDisk()
        With OpenFileDialog1
            .FileName = ""
            .DefaultExt = ".fss"
            .Filter = "Floppy Snapshots (.fss)|*.fss|DD Disk Images (.img)|*.img"
            .FilterIndex = 0
            .Title = "Choose Image File"
            .ShowDialog(Me)
        End With
        Dim sImgFile As String = OpenFileDialog1.FileName
        If sImgFile = "" Then Exit Sub
        Dim fsImage As System.IO.FileStream
        Try
            fsImage = New System.IO.FileStream(sImgFile, FileMode.Open)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical) : Exit Sub
        End Try
        btnCreate.Enabled = False
        ' Declaring the array with upper bound 18432 gives 18433 bytes, while every read and write
        ' uses only the first 18432.
        Dim bAry(18432) As Byte
        ' A device ID such as "A:" becomes "\\.\A:", which opens the whole volume rather than a
        ' file on it.
        Dim sDrive As String = "\\.\" & cboFloppy.Text
        Dim hDrive As IntPtr = CreateFile(sDrive, GENERIC_WRITE, FILE_SHARE_WRITE, IntPtr.Zero, OPEN_EXISTING, FILE_FLAG_NO_BUFFERING Or FILE_ATTRIBUTE_NORMAL, 0)
        With ProgressBar1
            .Minimum = 0
            .Maximum = 80
            .Value = 0
        End With
        Dim i As Integer = 1
        Dim nBytes As Integer
        For i = 1 To 80
            ' At the end of the image, Read returns fewer bytes than asked, and only that many are
            ' passed to WriteFile.
            Dim nRead As Integer = fsImage.Read(bAry, 0, 18432)
            Dim nResult As Integer = WriteFile(hDrive, bAry, nRead, nBytes, IntPtr.Zero)
            ' A return of 1 counts as success. Any other value shows the message and leaves the
            ' loop, and the handle and stream are still closed below.
            If nResult = 1 Then ProgressBar1.Value = i Else MsgBox("Bad Disk or No Disk in Drive.", MsgBoxStyle.Critical) : Exit For
            ' This lets the progress bar repaint and keeps the window responsive during the
            ' blocking loop. The disabled button stops a second transfer from starting meanwhile.
            Application.DoEvents()
        Next
        CloseHandle(hDrive)
        fsImage.Close()
        ProgressBar1.Value = 0
        btnCreate.Enabled = True
    End Sub

    Private Sub CreateImage()
        With SaveFileDialog1
            .FileName = ""
            .DefaultExt = ".fss"

            .Filter = "Floppy Snapshots (.fss)|*.fss|DD Disk Images (.img)|*.img"
            .FilterIndex = 0
            .Title = "Save Floppy Snapshot"
            .ShowDialog(Me)
        End With
        Dim sImgFile As String = SaveFileDialog1.FileName
        If sImgFile = "" Then Exit Sub
        Dim fsImage As System.IO.FileStream
        Try
            ' FileMode.Create replaces an existing file of the same name.
            fsImage = New System.IO.FileStream(sImgFile, FileMode.Create)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical) : Exit Sub
        End Try
        btnCreate.Enabled = False
        Dim bAry(18432) As Byte
        Dim sDrive As String = "\\.\" & cboFloppy.Text
        Dim hDrive As IntPtr = CreateFile(sDrive, GENERIC_READ, FILE_SHARE_READ, IntPtr.Zero, OPEN_EXISTING, FILE_FLAG_NO_BUFFERING Or FILE_ATTRIBUTE_NORMAL, 0)
        With ProgressBar1
            .Minimum = 0
            .Maximum = 80
            .Value = 0
        End With
        Dim i As Integer = 1
        Dim nBytes As Integer
        For i = 1 To 80
            ' Each call continues from where the previous one ended on the device, so 80 calls
            ' read the disk from start to end in order.
            Dim nResult As Integer = ReadFile(hDrive, bAry, 18432, nBytes, IntPtr.Zero)
            If nResult = 1 Then
                ' The full 18432 bytes are written whatever nBytes reports, so the image is always
                ' a whole number of chunks.
                fsImage.Write(bAry, 0, 18432)
                ProgressBar1.Value = i
            Else
                MsgBox("Bad Disk or No Disk in Drive.", MsgBoxStyle.Critical)
                Exit For
            End If
            Application.DoEvents()
        Next
        CloseHandle(hDrive)
        fsImage.Close()
        ProgressBar1.Value = 0
        btnCreate.Enabled = True
    End Sub

End Class
