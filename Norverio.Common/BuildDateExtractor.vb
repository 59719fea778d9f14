Imports System.IO

''' <summary>
''' Reads the link time stamp that the PE header of an assembly file carries.
''' </summary>
Friend Class BuildDateExtractor

    ''' <summary>
    ''' The header's TimeDateStamp counts seconds since 1970-01-01 UTC; returned as local time.
    ''' </summary>
    Friend Shared Function GetBuildDateTime(ByVal FileName As String) As DateTime
        Using reader As New BinaryReader(File.OpenRead(FileName))
            reader.BaseStream.Position = &H3C
            reader.BaseStream.Position = reader.ReadInt32() + 8
            Return New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(reader.ReadUInt32()).ToLocalTime()
        End Using
    End Function
End Class
