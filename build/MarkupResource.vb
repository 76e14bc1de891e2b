Imports System.IO

''' <summary>
''' Writes a markup file into a .res file as one Win32 resource, type 0xEBB and name 101, which
''' is where the generated page class reads its literal markup from, by byte offset. Arguments:
''' the markup file, the size in bytes that the page class expects, and the .res file.
''' </summary>
Module MarkupResource

    Function Main(ByVal args() As String) As Integer
        Dim data As Byte() = File.ReadAllBytes(args(0))
        If data.Length <> CInt(args(1)) Then
            Console.Error.WriteLine("{0} : error : the markup is {1} bytes; the generated page class expects {2}.", args(0), data.Length, args(1))
            Return 1
        End If
        Using w As New BinaryWriter(File.Create(args(2)))
            ' The empty entry that opens every .res file.
            w.Write(0) : w.Write(32) : w.Write(&HFFFF) : w.Write(&HFFFF)
            w.Write(0) : w.Write(0) : w.Write(0) : w.Write(0)
            ' The markup: data size, header size, type, name, data version, memory flags,
            ' neutral language, version and characteristics, then the data.
            w.Write(data.Length) : w.Write(32)
            w.Write(CUShort(&HFFFF)) : w.Write(CUShort(&HEBB))
            w.Write(CUShort(&HFFFF)) : w.Write(CUShort(101))
            w.Write(0) : w.Write(CUShort(&H30)) : w.Write(CUShort(0)) : w.Write(0) : w.Write(0)
            w.Write(data)
        End Using
        Return 0
    End Function

End Module
