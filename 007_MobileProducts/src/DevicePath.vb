''' <summary>
''' Maps a device path ("\My Documents\...") to the folder on this machine that the setting
''' DEVICE_ROOT names (default: the current folder), as the SQL Server CE stand-in does.
''' </summary>
Friend Module DeviceFiles
    Friend Function DevicePath(ByVal path As String) As String
        Dim root As String = Environment.GetEnvironmentVariable("DEVICE_ROOT")
        If String.IsNullOrEmpty(root) Then root = "."
        Return IO.Path.Combine(root, path.TrimStart("\"c).Replace("\"c, "/"c))
    End Function
End Module
