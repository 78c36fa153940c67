' Stand-in for Windows' Startup folder, compiled only off Windows, where
' System.Environment.GetFolderPath answers "" for it. Windows keeps the folder under the
' application data folder and always has it, so it is made when missing. The enum keeps
' System.Environment's values, so the folders that are still asked of System.Environment
' behave as before.

Friend Class Environment

    Public Enum SpecialFolder
        Startup = System.Environment.SpecialFolder.Startup
        Cookies = System.Environment.SpecialFolder.Cookies
        History = System.Environment.SpecialFolder.History
        InternetCache = System.Environment.SpecialFolder.InternetCache
    End Enum

    ' Only the Startup folder is asked of this class.
    Public Shared Function GetFolderPath(ByVal folder As SpecialFolder) As String
        Return IO.Directory.CreateDirectory(IO.Path.Combine(System.Environment.GetFolderPath( _
            System.Environment.SpecialFolder.ApplicationData), "Microsoft", "Windows", "Start Menu", "Programs", "Startup")).FullName
    End Function
End Class
