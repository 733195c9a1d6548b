' Writes the page's string resource (the static markup of edit.aspx) as a .res file: an empty first
' entry, then the markup as resource type 0xEBB, name 101, where ASP.NET's ReadStringResource finds it.
' Usage: StringResource <markup file> <.res file>
Module StringResource

    Sub Main(args As String())
        Dim data As Byte() = File.ReadAllBytes(args(0))
        Using writer As New BinaryWriter(File.Create(args(1)))
            ' Each header: data size, header size, type and name (0xFFFF then the number), data version,
            ' memory flags with language, version and characteristics.
            For Each value As Integer In {0, 32, &HFFFF, &HFFFF, 0, 0, 0, 0, data.Length, 32, &HEBBFFFF, &H65FFFF, 0, &H30, 0, 0}
                writer.Write(value)
            Next
            writer.Write(data)
            writer.Write(New Byte((4 - data.Length Mod 4) Mod 4 - 1) {})
        End Using
    End Sub

End Module
