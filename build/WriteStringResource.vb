Imports System.IO
Imports Microsoft.Build.Framework

''' <summary>
''' Writes TextFile as the .res file that the page's ReadStringResource reads: the empty entry that
''' begins every .res file, then the text's bytes as the resource of type 0xEBB, id 101, neutral
''' language.
''' </summary>
Public Class WriteStringResource
    Inherits Microsoft.Build.Utilities.Task

    <Required> Public Property TextFile As String
    <Required> Public Property ResFile As String

    Public Overrides Function Execute() As Boolean
        Dim data As Byte() = File.ReadAllBytes(TextFile)
        Using writer As New BinaryWriter(File.Create(ResFile))
            writer.Write(0) : writer.Write(32) : writer.Write(&HFFFF) : writer.Write(&HFFFF) : writer.Write(New Byte(15) {})
            writer.Write(data.Length) : writer.Write(32) : writer.Write(&HEBBFFFF) : writer.Write(&H65FFFF) : writer.Write(New Byte(15) {})
            writer.Write(data)
        End Using
        Return True
    End Function
End Class
