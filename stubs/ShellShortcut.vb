' Stand-in for the shell shortcut wrapper around Windows' COM shell link, which can't be had
' here. It reads the .lnk file itself (the Shell Link binary format) and answers the target
' from the LinkInfo's local base path and common path suffix.

Imports System.IO

Public Class ShellShortcut
    Implements IDisposable

    Private Const HAS_LINK_TARGET_ID_LIST As Integer = &H1
    Private Const HAS_LINK_INFO As Integer = &H2
    Private Const VOLUME_ID_AND_LOCAL_BASE_PATH As Integer = &H1

    Private ReadOnly sPath As String = ""

    Public Sub New(ByVal sLinkFile As String)
        Dim b() As Byte = File.ReadAllBytes(sLinkFile)
        Dim lFlags As Integer = BitConverter.ToInt32(b, 20)
        ' The header is 76 bytes; the ID list, when present, follows with its own size first.
        Dim iPos As Integer = &H4C
        If (lFlags And HAS_LINK_TARGET_ID_LIST) <> 0 Then iPos += 2 + BitConverter.ToUInt16(b, iPos)
        If (lFlags And HAS_LINK_INFO) = 0 Then Exit Sub

        If (BitConverter.ToInt32(b, iPos + 8) And VOLUME_ID_AND_LOCAL_BASE_PATH) <> 0 Then
            sPath = sAnsiString(b, iPos + BitConverter.ToInt32(b, iPos + 16)) & _
                    sAnsiString(b, iPos + BitConverter.ToInt32(b, iPos + 24))
        End If
    End Sub

    ' The target path, or "" when the link has no local base path.
    Public ReadOnly Property Path() As String
        Get
            Return sPath
        End Get
    End Property

    Private Shared Function sAnsiString(ByVal b() As Byte, ByVal iStart As Integer) As String
        Dim iEnd As Integer = Array.IndexOf(b, CByte(0), iStart)
        Return System.Text.Encoding.Default.GetString(b, iStart, iEnd - iStart)
    End Function

    ' The file is read whole in the constructor, so there is nothing left to release.
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
