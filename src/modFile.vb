' Helpers for pulling a Windows path out of text, totalling a directory tree's bytes and
' formatting a byte count.
Imports System.Text.RegularExpressions
Imports System.IO

Module modFile
    ''' <summary>
    ''' Returns the capture of the first pattern that matches, else "". "C:\Program Files\app.exe
    ''' -arg" gives "C:\Program Files\app.exe", and text ending in "C:\Temp\*" gives "C:\Temp\".
    ''' </summary>
    Function sParsePathFromString(ByVal sData As String) As String
        Dim r As Regex
        Dim mc As MatchCollection

        r = New Regex("([a-zA-Z]:\\([^<>:/\|]*\.\w{1,4})+)")
        mc = r.Matches(sData)
        For Each m As Match In mc
            Return m.Groups(1).Value
        Next

        r = New Regex(".*([a-zA-Z]:\\[^<>:/\|]*)\*$")
        mc = r.Matches(sData)
        For Each m As Match In mc
            Return m.Groups(1).Value
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Any error, such as a denied listing, ends this directory's sum with what was counted so far.
    ''' Each subfolder call catches its own errors, so the parent keeps going.
    ''' </summary>
    Function lGetDirSize(ByVal sInDir As String) As Long
        Dim d As New DirectoryInfo(sInDir)
        Dim sd As DirectoryInfo
        Dim fi As FileInfo
        Dim l As Long

        Try
            For Each fi In d.GetFiles()
                l += fi.Length
                Application.DoEvents()
            Next

            For Each sd In d.GetDirectories
                l += lGetDirSize(sd.FullName)
                Application.DoEvents()
            Next
        Catch
        End Try

        Return l
    End Function

    ''' <summary>
    ''' Counts under 1000 stay in bytes; larger ones divide by 1024, so 1500 gives "1.46 KB". Counts
    ''' of 1099511627776 or more match no branch and return "".
    ''' </summary>
    Function sBytesToString(ByVal lBytes As Long) As String
        Dim sOut As String = ""

        If lBytes < 1000 Then
            sOut = lBytes & " B"
        ElseIf lBytes < 1048576 Then
            sOut = FormatNumber(lBytes / 1024, 2) & " KB"
        ElseIf lBytes < 1073741824 Then
            sOut = FormatNumber(lBytes / 1024 / 1024, 2) & " MB"
        ElseIf lBytes < 1099511627776 Then
            sOut = FormatNumber(lBytes / 1024 / 1024 / 1024, 2) & " GB"
        End If

        Return sOut
    End Function
End Module
