' Walks the WinINet URL cache once, sorting each entry into cookies, history or temporary files,
' each kept in its own module-level array, and totals their sizes. lGetIECacheItems reads entries
' through FindFirstUrlCacheEntry and FindNextUrlCacheEntry into an unmanaged buffer. It frees and
' reallocates that buffer for each entry, copying the entry's strings before the buffer is
' released. The arrays are filled from index 1, so each count is also the last valid index.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.IO

Module modIE
    Public Structure IE_CACHE_ITEM
        Dim sURL As String
        Dim sFile As String
        Dim sSize As String
        Dim sDate As String
    End Structure
    Public lIECacheItemCount As Long
    Public IECacheItems() As IE_CACHE_ITEM
    Public Structure IE_COOKIE
        Dim sDomain As String
        Dim sSize As String
        Dim sFile As String
        Dim sDate As String
        Dim sURL As String
    End Structure
    Public lIECookieCount As Long
    Public IECookies() As IE_COOKIE
    Public Structure IE_HIST_ITEM
        Dim sURL As String
        Dim sUser As String
        Dim sDate As String
        Dim sSize As String
    End Structure
    Public lIEHistCount As Long
    Public IEHistItems() As IE_HIST_ITEM
    Public lIEBytes As Long
    Public sIEBytes As String

    ''' <summary>
    ''' These are compared with Marshal.GetLastWin32Error, which holds these codes because the
    ''' imports set SetLastError.
    ''' </summary>
    Public Const ERROR_NO_MORE_ITEMS As Integer = 259
    Public Const ERROR_INSUFFICIENT_BUFFER As Integer = 122

    ''' <summary>
    ''' Called first with no buffer so the API writes the size the entry needs into the ByRef size
    ''' argument, then again with a buffer of that size.
    ''' </summary>
    <DllImport("wininet.dll", EntryPoint:="FindFirstUrlCacheEntryA", CharSet:=CharSet.Auto, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Function FindFirstUrlCacheEntry(<MarshalAs(UnmanagedType.LPStr)> ByVal lpszUrlSearchPattern As String, ByVal lpFirstCacheEntryInfo As System.IntPtr, ByRef lpdwFirstCacheEntryInfoBufferSize As Integer) As System.IntPtr
    End Function

    <DllImport("wininet.dll", EntryPoint:="FindNextUrlCacheEntryA", CharSet:=CharSet.Auto, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Function FindNextUrlCacheEntry(ByVal hFind As System.IntPtr, ByVal lpNextCacheEntryInfo As System.IntPtr, ByRef lpdwNextCacheEntryInfoBufferSize As Integer) As Boolean
    End Function

    <DllImport("wininet.dll", SetLastError:=True)> _
    Public Function FindCloseUrlCache(ByVal hEnumHandle As System.IntPtr) As Boolean
    End Function

    <DllImport("wininet.dll", EntryPoint:="DeleteUrlCacheEntryA", CharSet:=CharSet.Auto, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Function DeleteUrlCacheEntry(ByVal lpszUrlName As System.IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Returns the bytes counted for the kinds requested: file lengths for cookies and temporary
    ''' files whose local file exists, and dwStructSize for history entries. A False flag skips that
    ''' kind, leaving its count at 0.
    ''' </summary>
    Function lGetIECacheItems(ByVal fCookies As Boolean, ByVal fHist As Boolean, ByVal fTemp As Boolean) As Long

        ' Slot 0 is never written here and keeps whatever it held, so entries occupy 1 to the
        ' count.
        lIECacheItemCount = 0
        ReDim Preserve IECacheItems(lIECacheItemCount)
        lIECookieCount = 0
        ReDim Preserve IECookies(lIECookieCount)
        lIEHistCount = 0
        ReDim Preserve IEHistItems(lIEHistCount)

        Dim f As FileInfo
        Dim lRetVal As Long

        Dim pCacheEntry As IntPtr
        Dim fOK As Boolean
        Dim iCacheBuffer As Integer

        Dim pHandle As IntPtr = FindFirstUrlCacheEntry("", IntPtr.Zero, iCacheBuffer)
        pCacheEntry = Marshal.AllocHGlobal(iCacheBuffer)
        pHandle = FindFirstUrlCacheEntry("", pCacheEntry, iCacheBuffer)
        ' The first entry is sorted by the loop's first pass like every other; an empty cache
        ' gives no handle and no entry.
        fOK = pHandle <> 0
        Dim IECacheEntryInfo As INTERNET_CACHE_ENTRY_INFOA

        Dim sURL As String
        Dim sFile As String

        ' Each pass records the entry read last, then reads the next one. The loop ends when the
        ' handle is zero or the last call reported that no entries are left.
        Do While pHandle <> 0 And Not Marshal.GetLastWin32Error() = ERROR_NO_MORE_ITEMS
            ' DoEvents lets the form repaint and respond during a long walk.
            Application.DoEvents()

            If fOK Then
                'Copy Strings to memory
                IECacheEntryInfo = DirectCast(Marshal.PtrToStructure(pCacheEntry, GetType(INTERNET_CACHE_ENTRY_INFOA)), INTERNET_CACHE_ENTRY_INFOA)

                sURL = Marshal.PtrToStringAnsi(IECacheEntryInfo.lpszSourceUrlName)
                sFile = Marshal.PtrToStringAnsi(IECacheEntryInfo.lpszLocalFileName)

                ' The URL prefix picks the kind, matched without case under Option Compare Text.
                ' Anything that is not a cookie or a visit goes to temporary files.
                If Left(sURL, 6) = "Cookie" Then
                    If fCookies Then
                        lIECookieCount += 1
                        ReDim Preserve IECookies(lIECookieCount)
                        IECookies(lIECookieCount).sURL = sURL
                        ' InStr's 1-based position of "@", used as a 0-based Substring start,
                        ' skips past the "@". "Cookie:user@site/" has "@" at 12, giving "site/".
                        ' With no "@", InStr gives 0 and the whole URL is kept.
                        IECookies(lIECookieCount).sDomain = sURL.Substring(InStr(sURL, "@", CompareMethod.Text))
                        IECookies(lIECookieCount).sFile = sFile
                        ' A cookie whose file is missing is still listed, with no size and nothing
                        ' added to the total.
                        If File.Exists(sFile) Then
                            f = New FileInfo(sFile)
                            lRetVal += f.Length
                            IECookies(lIECookieCount).sSize = sBytesToString(f.Length)
                        End If
                        Try
                            ' The low half is masked because, as a signed Integer, a value such as
                            ' -1 would sign-extend over the high half. FromFileTime throws on
                            ' out-of-range values, and the Catch leaves sDate unset.
                            Dim lFT As Long = (CLng(IECacheEntryInfo.LastAccessTime.dwHighDateTime) << 32) Or (IECacheEntryInfo.LastAccessTime.dwLowDateTime And &HFFFFFFFFL)
                            IECookies(lIECookieCount).sDate = Date.FromFileTime(lFT).ToLongDateString
                        Catch
                        End Try

                    End If
                ElseIf Left(sURL, 7) = "Visited" Then
                    If fHist Then
                        lIEHistCount += 1
                        ReDim Preserve IEHistItems(lIEHistCount)
                        IEHistItems(lIEHistCount).sURL = sURL
                        ' History entries are sized by dwStructSize, not by a file length.
                        lRetVal += IECacheEntryInfo.dwStructSize
                        IEHistItems(lIEHistCount).sSize = sBytesToString(IECacheEntryInfo.dwStructSize)
                        Try
                            Dim lFT As Long = (CLng(IECacheEntryInfo.LastAccessTime.dwHighDateTime) << 32) Or (IECacheEntryInfo.LastAccessTime.dwLowDateTime And &HFFFFFFFFL)
                            IEHistItems(lIEHistCount).sDate = Date.FromFileTime(lFT).ToLongDateString()
                        Catch
                        End Try
                    End If
                Else
                    If fTemp Then
                        lIECacheItemCount += 1
                        ReDim Preserve IECacheItems(lIECacheItemCount)
                        IECacheItems(lIECacheItemCount).sFile = sFile
                        IECacheItems(lIECacheItemCount).sURL = sURL
                        Try
                            Dim lFT As Long = (CLng(IECacheEntryInfo.LastAccessTime.dwHighDateTime) << 32) Or (IECacheEntryInfo.LastAccessTime.dwLowDateTime And &HFFFFFFFFL)
                            IECacheItems(lIECacheItemCount).sDate = Date.FromFileTime(lFT).ToLongDateString()
                        Catch
                        End Try
                        ' A failure reading the file leaves sSize unset and adds nothing to the
                        ' total.
                        Try
                            If File.Exists(sFile) Then
                                f = New FileInfo(sFile)
                                lRetVal += f.Length
                                IECacheItems(lIECacheItemCount).sSize = sBytesToString(f.Length)
                            End If
                        Catch
                        End Try
                    End If
                End If
            End If

            ' The entry's strings have been copied, so its buffer is freed before the next read.
            Marshal.FreeHGlobal(pCacheEntry)
            ' The next buffer is sized from iCacheBuffer as the last call left it.
            pCacheEntry = Marshal.AllocHGlobal(iCacheBuffer)
            fOK = FindNextUrlCacheEntry(pHandle, pCacheEntry, iCacheBuffer)

            ' A larger next entry makes the call fail with ERROR_INSUFFICIENT_BUFFER. It is
            ' retried once with 4096 bytes, which overrides the size the failed call reported.
            If Not fOK AndAlso Marshal.GetLastWin32Error() = ERROR_INSUFFICIENT_BUFFER Then
                iCacheBuffer = 4096
                Marshal.FreeHGlobal(pCacheEntry)
                pCacheEntry = Marshal.AllocHGlobal(iCacheBuffer)
                fOK = FindNextUrlCacheEntry(pHandle, pCacheEntry, iCacheBuffer)
            End If
        Loop
        ' One buffer is always still allocated here, and the handle is closed only if enumeration
        ' started.
        Marshal.FreeHGlobal(pCacheEntry)
        If pHandle <> 0 Then FindCloseUrlCache(pHandle)

        Return lRetVal
    End Function

    ''' <summary>
    ''' Sequential layout places each field as the native structure does, so the pointer fields
    ''' take IntPtr's size and alignment on 32-bit and 64-bit alike.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure INTERNET_CACHE_ENTRY_INFOA
        Public dwStructSize As UInt32
        ''' <summary>
        ''' These point to strings the call writes into the entry buffer, so they are copied before
        ''' that buffer is freed.
        ''' </summary>
        Public lpszSourceUrlName As IntPtr
        Public lpszLocalFileName As IntPtr
        Public CacheEntryType As UInt32
        Public dwUseCount As UInt32
        Public dwHitRate As UInt32
        Public dwSizeLow As UInt32
        Public dwSizeHigh As UInt32
        ''' <summary>
        ''' Each FILETIME holds two 32-bit halves that lGetIECacheItems joins into one 64-bit value
        ''' before converting.
        ''' </summary>
        Public LastModifiedTime As FILETIME
        Public ExpireTime As FILETIME
        Public LastAccessTime As FILETIME
        Public LastSyncTime As FILETIME
        Public lpHeaderInfo As IntPtr
        Public dwHeaderInfoSize As UInt32
        Public lpszFileExtension As IntPtr
        ''' <summary>
        ''' The native structure ends in a union of dwReserved and dwExemptDelta; this one field
        ''' stands for both.
        ''' </summary>
        Public dwReserved As UInt32
    End Structure
End Module
