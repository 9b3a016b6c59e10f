' Stand-in for Windows' WMI (System.Management), which Mono does not implement: it answers
' Win32_LogicalDisk from this machine's drive table, the text file named by the environment
' variable WIN32_DRIVES, one drive a line: DeviceID, DriveType (2 removable, 3 local disk) and
' the file that holds the drive's raw bytes. No variable or no such file means no drives.

Public Class ManagementClass

    Private ReadOnly sPath As String

    Public Sub New(ByVal path As String)
        sPath = path
    End Sub

    Public Function GetInstances() As ManagementObjectCollection
        Dim objInstances As New ManagementObjectCollection
        Dim sTable As String = Environment.GetEnvironmentVariable("WIN32_DRIVES")
        If String.Compare(sPath, "Win32_LogicalDisk", True) <> 0 OrElse sTable = "" OrElse Not File.Exists(sTable) Then Return objInstances
        For Each sLine As String In File.ReadAllLines(sTable)
            Dim sFields() As String = sLine.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If sFields.Length < 2 Then Continue For
            Dim mo As New ManagementObject
            mo.Properties("DeviceID") = sFields(0)
            mo.Properties("DriveType") = UInteger.Parse(sFields(1))
            objInstances.Add(mo)
        Next
        Return objInstances
    End Function

End Class

Public Class ManagementObjectCollection
    Inherits List(Of ManagementObject)
End Class

Public Class ManagementObject

    ' WMI's property names are not case-sensitive.
    Friend ReadOnly Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
        Get
            Return Properties(propertyName)
        End Get
    End Property

End Class
