Imports System.IO

Module modPEHeader

    ''' <summary>
    ''' Offset 0x3C of the image holds the file position of the four-byte PE signature, so
    ''' LoadPEFile seeks here before it reads anything else.
    ''' </summary>
    Private Const PE_SIGNATURE_OFFSET_LOCATION As Integer = &H3C

#Region " Nested structures "
    ' See Microsoft PE and COFF Specification for more detail.

    ' File header format.
    Structure FILE_HEADER
        ''' <summary>
        ''' LoadPEFile fills these fields one by one in on-disk order, which is 2+2+4+4+4+2+2 = 20
        ''' bytes, so the optional header starts 24 bytes past the signature offset.
        ''' </summary>
        Dim Machine As UInt16
        ''' <summary>
        ''' Sets the size of mySectionHeaders and the range that RvaToOffset searches.
        ''' </summary>
        Dim NumberOfSections As UInt16
        Dim TimeDateStamp As UInt32
        Dim PointerToSymbolTable As UInt32
        Dim NumberOfSymbols As UInt32
        ''' <summary>
        ''' LoadPEFile rejects any value below 96.
        ''' </summary>
        Dim SizeOfOptionalHeader As UInt16
        Dim Characteristics As UInt16
    End Structure


    ' Optional header format.
    Structure OPTIONAL_HEADER
        ' Standard fields.
        Dim Magic As UInt16
        ''' <summary>
        ''' The standard fields take 2+1+1+6*4 = 28 bytes, and the Windows-specific fields up to
        ''' NumberOfRvaAndSizes take 68 more, which makes the 96-byte minimum that LoadPEFile
        ''' checks.
        ''' </summary>
        Dim MajorLinkerVersion As Byte
        Dim MinorLinkerVersion As Byte
        Dim SizeOfCode As UInt32
        Dim SizeOfInitializedData As UInt32
        Dim SizeOfUninitializedData As UInt32
        Dim AddressOfEntryPoint As UInt32
        Dim BaseOfCode As UInt32
        ''' <summary>
        ''' BaseOfData exists only in the PE32 layout, which the Magic check of 0x10B requires.
        ''' </summary>
        Dim BaseOfData As UInt32
        ' Windows specific fields.
        Dim ImageBase As UInt32
        Dim SectionAlignment As UInt32
        Dim FileAlignment As UInt32
        Dim MajorOperatingSystemVersion As UInt16
        Dim MinorOperatingSystemVersion As UInt16
        Dim MajorImageVersion As UInt16
        Dim MinorImageVersion As UInt16
        Dim MajorSubsystemVersion As UInt16
        Dim MinorSubsystemVersion As UInt16
        Dim Win32VersionValue As UInt32
        Dim SizeOfImage As UInt32
        Dim SizeOfHeaders As UInt32
        Dim CheckSum As UInt32
        Dim Subsystem As UInt16
        Dim DllCharacteristics As UInt16
        Dim SizeOfStackReserve As UInt32
        Dim SizeOfStackCommit As UInt32
        Dim SizeOfHeapReserve As UInt32
        Dim SizeOfHeapCommit As UInt32
        Dim LoaderFlags As UInt32
        ''' <summary>
        ''' Must be at least 16, and only the first 16 directories are read.
        ''' </summary>
        Dim NumberOfRvaAndSizes As UInt32
    End Structure


    ' Data directory structure.
    Structure DATA_DIRECTORY
        ''' <summary>
        ''' An RVA, which RvaToOffset turns into a file offset; directory index 1 is the import
        ''' table.
        ''' </summary>
        Dim VirtualAddress As UInt32
        Dim Size As UInt32
    End Structure


    ' Section header structure.
    Structure SECTION_HEADER
        ''' <summary>
        ''' The 8 name bytes are read as characters, so a shorter name keeps its trailing null
        ''' characters.
        ''' </summary>
        Dim Name As String
        Dim VirtualSize As UInt32
        Dim VirtualAddress As UInt32
        ''' <summary>
        ''' RvaToOffset treats VirtualAddress up to VirtualAddress + SizeOfRawData as the part of
        ''' the section that is backed by file data.
        ''' </summary>
        Dim SizeOfRawData As UInt32
        ''' <summary>
        ''' The file offset of the section's data, to which an RVA's distance into the section is
        ''' added.
        ''' </summary>
        Dim PointerToRawData As UInt32
        Dim PointerToRelocations As UInt32
        Dim PointerToLineNumbers As UInt32
        Dim NumberOfRelocations As UInt16
        Dim NumberOfLineNumbers As UInt16
        Dim Characteristics As UInt32
    End Structure


    ' Import directory entries.
    Structure IMPORT_DIRECTORY_ENTRY
        ''' <summary>
        ''' Points to a zero-terminated array of 32-bit entries, each either an ordinal (high bit
        ''' set) or the RVA of a hint/name entry.
        ''' </summary>
        Dim ImportLookupTableRVA As UInt32
        Dim TimeDateStamp As UInt32
        Dim ForwarderChain As UInt32
        ''' <summary>
        ''' The RVA of the DLL's null-terminated name; zero marks the entry that ends the table.
        ''' </summary>
        Dim NameRVA As UInt32
        Dim ImportAddressTableRVA As UInt32
    End Structure
#End Region

#Region " Imports "

    ''' <summary>
    ''' A single LoadPEFile call fills every private field in turn, and DllImports gives the result;
    ''' RvaToOffset and StringFromRVA depend on the section headers that the call has already read.
    ''' </summary>
    Class PE_COFF_HEADER
        Private myFileHeader As FILE_HEADER
        Private myOptionalHeader As OPTIONAL_HEADER
        ''' <summary>
        ''' Fixed at 16 entries, indices 0 to 15, to match the minimum NumberOfRvaAndSizes check.
        ''' </summary>
        Private myDataDirectories(15) As DATA_DIRECTORY
        Private mySectionHeaders() As SECTION_HEADER
        ''' <summary>
        ''' Grows one element per descriptor in lockstep with myDLLImports, so index n in both
        ''' arrays is the same DLL.
        ''' </summary>
        Private myImportDirectoryEntries() As IMPORT_DIRECTORY_ENTRY
        Private myDLLImports() As DLLImport

        Public ReadOnly Property DllImports() As PE_COFF_HEADER.DLLImport()
            Get
                ' Returns the internal array reference, which is Nothing until LoadPEFile has
                ' finished the import loop.
                Return myDLLImports
            End Get
        End Property

        ''' <summary>
        ''' Reads forward through the signature, file header, optional header, directories and
        ''' section headers, then jumps by RVA into the import table; each stage relies on fields
        ''' read before it, and bad headers throw before imports are touched.
        ''' </summary>
        Public Sub LoadPEFile(ByVal sFile As String)
            ' The file is opened read-only with FileShare.Read, and the Using block closes the
            ' stream even when a check throws.
            Using br As New BinaryReader(File.Open(sFile, FileMode.Open, FileAccess.Read, FileShare.Read))

                ' Get the offset to the location of the PE signature.
                br.BaseStream.Seek(PE_SIGNATURE_OFFSET_LOCATION, SeekOrigin.Begin)

                ' The PE signature offset location is stored at 0x003C.
                Dim intSignOffset As UInt16 = br.ReadUInt16

                ' Go to the PE signature.
                br.BaseStream.Seek(intSignOffset, SeekOrigin.Begin)

                ' Make sure we have the right signature, else throw an error.
                Dim sPE As New String(br.ReadChars(4))
                ' Any four bytes other than 'P', 'E', 0, 0 stop the load before any header field
                ' is stored.
                If sPE <> "PE" & vbNullChar & vbNullChar Then
                    Throw New ApplicationException("File does not appear to be a valid PE iamge.")
                End If

                ' File header.
                myFileHeader.Machine = br.ReadUInt16
                myFileHeader.NumberOfSections = br.ReadUInt16
                myFileHeader.TimeDateStamp = br.ReadUInt32
                myFileHeader.PointerToSymbolTable = br.ReadUInt32
                myFileHeader.NumberOfSymbols = br.ReadUInt32
                myFileHeader.SizeOfOptionalHeader = br.ReadUInt16
                myFileHeader.Characteristics = br.ReadUInt16

                ' The image must have an optional header, else throw an exception.
                If myFileHeader.SizeOfOptionalHeader < 96 Then
                    ' 96 bytes is exactly the PE32 optional header up to NumberOfRvaAndSizes, so a
                    ' smaller header cannot hold the fields read below.
                    Throw New ApplicationException("File does not appear to be a valid PE iamge.")
                End If
                ' Optional header.
                myOptionalHeader.Magic = br.ReadUInt16

                ' The image must be a valid PE32 image.
                If myOptionalHeader.Magic <> &H10B Then
                    ' 0x10B marks PE32; PE32+ widens ImageBase and the stack and heap fields to 64
                    ' bits and drops BaseOfData, so the fixed reads below would misalign.
                    Throw New ApplicationException("File is not a valid PE32 image.")
                End If
                myOptionalHeader.MajorLinkerVersion = br.ReadByte
                myOptionalHeader.MinorLinkerVersion = br.ReadByte
                myOptionalHeader.SizeOfCode = br.ReadUInt32
                myOptionalHeader.SizeOfInitializedData = br.ReadUInt32
                myOptionalHeader.SizeOfUninitializedData = br.ReadUInt32
                myOptionalHeader.AddressOfEntryPoint = br.ReadUInt32
                myOptionalHeader.BaseOfCode = br.ReadUInt32
                myOptionalHeader.BaseOfData = br.ReadUInt32
                myOptionalHeader.ImageBase = br.ReadUInt32
                myOptionalHeader.SectionAlignment = br.ReadUInt32
                myOptionalHeader.FileAlignment = br.ReadUInt32
                myOptionalHeader.MajorOperatingSystemVersion = br.ReadUInt16
                myOptionalHeader.MinorOperatingSystemVersion = br.ReadUInt16
                myOptionalHeader.MajorImageVersion = br.ReadUInt16
                myOptionalHeader.MinorImageVersion = br.ReadUInt16
                myOptionalHeader.MajorSubsystemVersion = br.ReadUInt16
                myOptionalHeader.MinorSubsystemVersion = br.ReadUInt16
                myOptionalHeader.Win32VersionValue = br.ReadUInt32
                myOptionalHeader.SizeOfImage = br.ReadUInt32
                myOptionalHeader.SizeOfHeaders = br.ReadUInt32
                myOptionalHeader.CheckSum = br.ReadUInt32
                myOptionalHeader.Subsystem = br.ReadUInt16
                myOptionalHeader.DllCharacteristics = br.ReadUInt16
                myOptionalHeader.SizeOfStackReserve = br.ReadUInt32
                myOptionalHeader.SizeOfStackCommit = br.ReadUInt32
                myOptionalHeader.SizeOfHeapReserve = br.ReadUInt32
                myOptionalHeader.SizeOfHeapCommit = br.ReadUInt32
                myOptionalHeader.LoaderFlags = br.ReadUInt32

                ' The image must have 16 directories; throw an error if it does not.
                myOptionalHeader.NumberOfRvaAndSizes = br.ReadUInt32
                If myOptionalHeader.NumberOfRvaAndSizes < 16 Then
                    ' The fixed loop below reads exactly 16 directories, so fewer than 16 is
                    ' rejected.
                    Throw New ApplicationException("Invalid number of section headers.")
                End If

                ' Read directories.
                For j As Integer = 0 To 15
                    ' Each directory is 8 bytes, so the 16 directories take 128 bytes after the
                    ' 96-byte fields.
                    myDataDirectories(j).VirtualAddress = br.ReadUInt32
                    myDataDirectories(j).Size = br.ReadUInt32
                Next

                ' Read section headers.
                ReDim Preserve mySectionHeaders(myFileHeader.NumberOfSections - 1)
                ' Section headers follow the directories at 40 bytes each; with zero sections the
                ' array is empty, this loop is skipped, and any later RVA lookup throws.
                For j As Integer = 0 To myFileHeader.NumberOfSections - 1
                    With mySectionHeaders(j)
                        .Name = New String(br.ReadChars(8))
                        .VirtualSize = br.ReadUInt32
                        .VirtualAddress = br.ReadUInt32
                        .SizeOfRawData = br.ReadUInt32
                        .PointerToRawData = br.ReadUInt32
                        .PointerToRelocations = br.ReadUInt32
                        .PointerToLineNumbers = br.ReadUInt32
                        .NumberOfRelocations = br.ReadUInt16
                        .NumberOfLineNumbers = br.ReadUInt16
                        .Characteristics = br.ReadUInt32
                    End With
                Next

                ' Before reading the import directory entries make sure that
                ' the image has an import table. Otherwise throw an exception.
                If myDataDirectories(1).Size = 0 Then
                    ' A zero-sized import directory means there are no imports, which is reported
                    ' as ArgumentException rather than ApplicationException.
                    Throw New ArgumentException("No Import Table Found.")
                End If

                ' Start reading the import directory table.
                Dim nEntries As Integer = 0
                ' RvaToOffset needs the section headers, which is why they are read before this
                ' seek.
                br.BaseStream.Seek(RvaToOffset(myDataDirectories(1).VirtualAddress), SeekOrigin.Begin)

                ' The start and end of the import directory table.
                Dim entriesStart As Integer = CInt(br.BaseStream.Position)
                ' For example, a start of 0x600 and a Size of 60 (three 20-byte descriptors) gives
                ' an end of 0x63C.
                Dim entriesEnd As Integer = CInt(CLng(myDataDirectories(1).Size) + entriesStart)

                ' Read until a null entry is encountered or reached the end of the 
                ' import direcotry table.
                Do
                    ' Each pass grows both arrays by one, and ReDim Preserve copies the existing
                    ' elements every time.
                    ReDim Preserve myImportDirectoryEntries(nEntries)
                    ReDim Preserve myDLLImports(nEntries)
                    With myImportDirectoryEntries(nEntries)
                        .ImportLookupTableRVA = br.ReadUInt32
                        .TimeDateStamp = br.ReadUInt32
                        .ForwarderChain = br.ReadUInt32
                        .NameRVA = br.ReadUInt32
                        .ImportAddressTableRVA = br.ReadUInt32
                        ' A zero NameRVA is the null descriptor that ends the table; its slot
                        ' stays empty and is trimmed after the loop.
                        If .NameRVA > 0 Then
                            ' Reading the name and the lookup table moves the stream, so the
                            ' position after this 20-byte descriptor is saved for the next one.
                            Dim saveImportDirectoryPos As UInt32 = CUInt(br.BaseStream.Position)
                            ' Read the module name.
                            myDLLImports(nEntries).Name = StringFromRVA(.NameRVA, br)

                            ' Read the import lookup table for the current module...
                            Dim importLookupTableOffset As UInt32 = RvaToOffset(.ImportLookupTableRVA)
                            Dim dwLookupEntryVal As UInt32
                            Dim dwNumImportsByOrdinal As Integer
                            Dim dwNumImportsByName As Integer
                            Dim dwHintNameTableRVA As UInt32
                            Dim dwHintNameOffset As UInt32
                            Dim bHintName As Byte
                            Dim szHintNameValue As String
                            ' Jumps to this DLL's lookup table, whose 32-bit entries are read one
                            ' after another until a zero entry.
                            br.BaseStream.Position = importLookupTableOffset
                            dwLookupEntryVal = br.ReadUInt32
                            dwNumImportsByOrdinal = 0
                            dwNumImportsByName = 0
                            ' Each flag becomes True only when an import of that kind is found;
                            ' while a flag stays False, its array stays Nothing.
                            myDLLImports(nEntries).fName = False
                            myDLLImports(nEntries).fOrd = False
                            Do Until dwLookupEntryVal = 0
                                ' if the imported function is based on an ordinal
                                If dwLookupEntryVal And &H80000000 Then
                                    ' The stored ordinal is the entry with its high bit cleared;
                                    ' for example, 0x80000010 stores 16.
                                    myDLLImports(nEntries).fOrd = True
                                    ReDim Preserve _
                                        myDLLImports(nEntries).ImportsByOrdinal(dwNumImportsByOrdinal)
                                    myDLLImports(nEntries).ImportsByOrdinal(dwNumImportsByOrdinal) =
                                        CInt(dwLookupEntryVal And &H7FFFFFFF)
                                    dwNumImportsByOrdinal += 1
                                Else ' else it is by name
                                    ' With the high bit clear, the entry is the RVA of a hint/name
                                    ' entry: a 2-byte hint followed by a null-terminated name.
                                    dwHintNameTableRVA = dwLookupEntryVal And &H7FFFFFFF
                                    ' The stream is already past this lookup entry, so saving it
                                    ' here lets the next read continue the table after the name
                                    ' detour.
                                    dwHintNameOffset = CUInt(br.BaseStream.Position)
                                    br.BaseStream.Position = RvaToOffset(dwHintNameTableRVA)
                                    ' Skips the 2-byte hint, since only the name is kept.
                                    br.ReadInt16()
                                    szHintNameValue = ""
                                    bHintName = br.ReadByte()
                                    Do Until bHintName = 0
                                        ' Chr maps each byte to one character, building the name
                                        ' byte by byte.
                                        szHintNameValue = szHintNameValue & Chr(bHintName)
                                        bHintName = br.ReadByte()
                                    Loop
                                    br.BaseStream.Position = dwHintNameOffset
                                    myDLLImports(nEntries).fName = True
                                    ReDim Preserve _
                                        myDLLImports(nEntries).ImportsByName(dwNumImportsByName)
                                    myDLLImports(nEntries).ImportsByName(dwNumImportsByName) = szHintNameValue
                                    dwNumImportsByName += 1
                                End If
                                ' Read the next lookup table entry.
                                dwLookupEntryVal = br.ReadUInt32
                            Loop
                            ' Reset the file pointer.
                            br.BaseStream.Position = saveImportDirectoryPos

                        End If
                    End With
                    ' nEntries counts every descriptor read, including a null one; the loop goes
                    ' on while the last descriptor had a name and the restored position is still
                    ' before entriesEnd.
                    nEntries += 1
                Loop While myImportDirectoryEntries(nEntries - 1).NameRVA > 0 _
                            And br.BaseStream.Position < entriesEnd

                ' Adjust the entry and name counter so it counts the named entries only, and remove the
                ' empty entry that ends the table from the dll and entry name arrays.
                If myImportDirectoryEntries(nEntries - 1).NameRVA = 0 Then nEntries -= 1
                ' For example, if four descriptors are read and the fourth is null, nEntries drops
                ' to 3 and both arrays keep indices 0 to 2; a table that ends by size alone loses
                ' nothing.
                ReDim Preserve myImportDirectoryEntries(nEntries - 1)
                ReDim Preserve myDLLImports(nEntries - 1)
            End Using

        End Sub

        ''' <summary>
        ''' Moves the shared reader to the string and leaves it just past the terminator, so a
        ''' caller that needs its place must save and restore it, as LoadPEFile does.
        ''' </summary>
        Private Function StringFromRVA(ByVal RVA As UInt32, _
                ByRef br As BinaryReader) As String
            ' Returns a string from the supplied RVA.

            ' Translate the RVA to a file position.
            Dim foffset As UInt32
            ' Throws if the RVA lies outside every section.
            foffset = RvaToOffset(RVA)

            ' Find and extract the string.
            Dim bNextCharacter As Byte
            br.BaseStream.Seek(foffset, SeekOrigin.Begin)
            Dim sResult As String = ""
            bNextCharacter = br.ReadByte
            ' Stops at the first zero byte; with no terminator, ReadByte reaches the end of the
            ' stream and throws EndOfStreamException.
            Do Until bNextCharacter = 0
                sResult = sResult & Chr(bNextCharacter)
                bNextCharacter = br.ReadByte
            Loop

            ' If there is no string then throw an exception.
            If sResult.Length = 0 Then
                ' A string that begins with a zero byte counts as an error.
                Throw New ArgumentException( _
                    "No string found at RVA: " & RVA.ToString)
            End If
            Return sResult
        End Function

        ''' <summary>
        ''' Scans the section headers in order and uses the first one whose raw-data range holds the
        ''' RVA; with VirtualAddress 0x2000, SizeOfRawData 0x800 and PointerToRawData 0x400, RVA
        ''' 0x2150 maps to 0x2150 - 0x2000 + 0x400 = 0x550.
        ''' </summary>
        Private Function RvaToOffset(ByVal RVA As System.UInt32) _
                As System.UInt32
            ' Takes a given RVA and returns the corresponding file offset for it.

            For j As Integer = 0 To myFileHeader.NumberOfSections - 1
                ' If the RVA resides on this section process it.
                With mySectionHeaders(j)
                    ' CLng widens the sum so that VirtualAddress + SizeOfRawData cannot overflow
                    ' UInt32, and the upper bound uses raw size, so RVAs only in a section's
                    ' virtual tail are rejected.
                    If .VirtualAddress <= RVA And _
                        (CLng(.VirtualAddress) + .SizeOfRawData) > RVA Then
                        ' Cannot underflow, because the check above ensures VirtualAddress <= RVA.
                        Return RVA - .VirtualAddress + .PointerToRawData
                    End If
                End With
            Next

            ' If we make it down here, the RVA is invalid.
            Throw New System.Exception("Invalid RVA adddress.")
        End Function

        ''' <summary>
        ''' One entry per imported DLL; ImportsByName and ImportsByOrdinal are Nothing unless the
        ''' matching fName or fOrd flag is True.
        ''' </summary>
        Public Structure DLLImport
            Dim Name As String
            Dim ImportsByName() As String
            ''' <summary>
            ''' Ordinals are stored with the lookup entry's high bit cleared.
            ''' </summary>
            Dim ImportsByOrdinal() As Integer
            Dim fOrd As Boolean
            Dim fName As Boolean
        End Structure
    End Class


#End Region

End Module
