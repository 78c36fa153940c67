''' <summary>
''' Writes small PE images for the Dependency Viewer tests: a first section of code and a second
''' one holding the import table, mapped at RVA &H2000 from file offset &H400.
''' </summary>
Friend Module PeImage
    Private Const IMPORT_RVA As Integer = &H2000
    Private Const IMPORT_OFFSET As Integer = &H400

    ''' <summary>
    ''' Each dll is its name followed by its functions: a String is imported by name, an Integer by
    ''' ordinal. A magic of &H20B makes it PE32+.
    ''' </summary>
    Function Write(ByVal sPath As String, ByVal magic As UShort, ByVal ParamArray dlls()() As Object) As String
        Dim idata As New MemoryStream()
        Dim w As New BinaryWriter(idata)
        w.Write(New Byte(20 * (dlls.Length + 1) - 1) {})
        For i As Integer = 0 To dlls.Length - 1
            Dim lookup As New List(Of UInteger)
            For Each f As Object In dlls(i).Skip(1)
                If TypeOf f Is Integer Then
                    lookup.Add(&H80000000UI Or CUInt(f))
                Else
                    lookup.Add(CUInt(IMPORT_RVA + idata.Position))
                    w.Write(0S)
                    w.Write(Text.Encoding.ASCII.GetBytes(f & vbNullChar))
                End If
            Next
            Dim nameRva As UInteger = CUInt(IMPORT_RVA + idata.Position)
            w.Write(Text.Encoding.ASCII.GetBytes(dlls(i)(0) & vbNullChar))
            Dim lookupRva As UInteger = CUInt(IMPORT_RVA + idata.Position)
            For Each entry As UInteger In lookup.Concat({0UI})
                w.Write(entry)
            Next
            Dim here As Long = idata.Position
            idata.Position = 20 * i
            For Each field As UInteger In {lookupRva, 0UI, 0UI, nameRva, lookupRva}
                w.Write(field)
            Next
            idata.Position = here
        Next

        Dim pe As New BinaryWriter(New MemoryStream())
        pe.Write(Text.Encoding.ASCII.GetBytes("MZ"))
        pe.Seek(&H3C, SeekOrigin.Begin) : pe.Write(&H80)
        pe.Seek(&H80, SeekOrigin.Begin) : pe.Write(Text.Encoding.ASCII.GetBytes("PE" & vbNullChar & vbNullChar))
        ' File header: i386, two sections, a 224-byte optional header.
        pe.Write(&H14CS) : pe.Write(2S) : pe.Write(New Byte(11) {}) : pe.Write(224S) : pe.Write(&H102S)
        ' Optional header: 96 bytes of fields ending in the count of 16 directories, then the
        ' directories, of which the second is the import table.
        pe.Write(magic) : pe.Write(New Byte(89) {}) : pe.Write(16)
        pe.Write(New Byte(7) {}) : pe.Write(IMPORT_RVA) : pe.Write(20 * (dlls.Length + 1)) : pe.Write(New Byte(111) {})
        For Each section As Object() In {New Object() {".text", &H1000, &H200, &H200}, New Object() {".idata", IMPORT_RVA, CInt(idata.Length), IMPORT_OFFSET}}
            pe.Write(Text.Encoding.ASCII.GetBytes(CStr(section(0)).PadRight(8, vbNullChar)))
            pe.Write(CInt(section(2))) : pe.Write(CInt(section(1))) : pe.Write(CInt(section(2))) : pe.Write(CInt(section(3)))
            pe.Write(New Byte(15) {})
        Next
        pe.Seek(IMPORT_OFFSET, SeekOrigin.Begin) : pe.Write(idata.ToArray())
        File.WriteAllBytes(sPath, CType(pe.BaseStream, MemoryStream).ToArray())
        Return sPath
    End Function
End Module
