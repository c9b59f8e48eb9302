' Part of the AODL stand-in: writes the zip container of an OpenDocument file. The zip classes
' of the framework here deflate even an entry asked to be stored, but ODF wants its first entry,
' "mimetype", stored as it is; so the container is written here, deflating the other entries.
Imports System.IO
Imports System.IO.Compression

Namespace AODL.Document

    Friend NotInheritable Class ZipWriter
        Implements IDisposable

        Private ReadOnly mOut As Stream
        Private ReadOnly mCentral As New MemoryStream()
        Private mCount As Integer
        Private Shared ReadOnly CrcTable As UInteger() = MakeCrcTable()

        Public Sub New(output As Stream)
            mOut = output
        End Sub

        Private Shared Function MakeCrcTable() As UInteger()
            Dim table(255) As UInteger
            For n = 0 To 255
                Dim c = CUInt(n)
                For k = 0 To 7
                    c = If((c And 1UI) <> 0, &HEDB88320UI Xor (c >> 1), c >> 1)
                Next
                table(n) = c
            Next
            Return table
        End Function

        Private Shared Function Crc32(data As Byte()) As UInteger
            Dim c = &HFFFFFFFFUI
            For Each b In data
                c = CrcTable(CInt((c Xor b) And &HFFUI)) Xor (c >> 8)
            Next
            Return c Xor &HFFFFFFFFUI
        End Function

        ''' <summary>Adds an entry, stored as it is or deflated.</summary>
        Public Sub Add(name As String, data As Byte(), compress As Boolean)
            Dim packed = data
            If compress Then
                Using ms As New MemoryStream()
                    Using z As New DeflateStream(ms, CompressionMode.Compress, True)
                        z.Write(data, 0, data.Length)
                    End Using
                    packed = ms.ToArray()
                End Using
            End If
            Dim nameBytes = Text.Encoding.UTF8.GetBytes(name)
            Dim crc = Crc32(data)
            Dim method As UShort = If(compress, 8US, 0US)
            Dim now = DateTime.Now
            Dim dosTime = CUShort((now.Hour << 11) Or (now.Minute << 5) Or (now.Second \ 2))
            Dim dosDate = CUShort(((now.Year - 1980) << 9) Or (now.Month << 5) Or now.Day)
            Dim offset = CUInt(mOut.Position)

            Dim local As New BinaryWriter(mOut, Text.Encoding.UTF8, True)
            local.Write(&H4034B50UI)
            local.Write(20US) : local.Write(&H800US) : local.Write(method) : local.Write(dosTime) : local.Write(dosDate)
            local.Write(crc) : local.Write(CUInt(packed.Length)) : local.Write(CUInt(data.Length))
            local.Write(CUShort(nameBytes.Length)) : local.Write(0US)
            local.Write(nameBytes)
            local.Write(packed)
            local.Flush()

            Dim central As New BinaryWriter(mCentral, Text.Encoding.UTF8, True)
            central.Write(&H2014B50UI)
            central.Write(20US) : central.Write(20US) : central.Write(&H800US) : central.Write(method) : central.Write(dosTime) : central.Write(dosDate)
            central.Write(crc) : central.Write(CUInt(packed.Length)) : central.Write(CUInt(data.Length))
            central.Write(CUShort(nameBytes.Length)) : central.Write(0US) : central.Write(0US)
            central.Write(0US) : central.Write(0US) : central.Write(0UI)
            central.Write(offset)
            central.Write(nameBytes)
            central.Flush()
            mCount += 1
        End Sub

        ''' <summary>Writes the central directory that ends the zip.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dim centralOffset = CUInt(mOut.Position)
            mCentral.WriteTo(mOut)
            Dim w As New BinaryWriter(mOut, Text.Encoding.UTF8, True)
            w.Write(&H6054B50UI)
            w.Write(0US) : w.Write(0US)
            w.Write(CUShort(mCount)) : w.Write(CUShort(mCount))
            w.Write(CUInt(mCentral.Length)) : w.Write(centralOffset)
            w.Write(0US)
            w.Flush()
        End Sub
    End Class

End Namespace
