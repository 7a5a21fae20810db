' Converts a list of PhoransoStar records to a byte array and back using BinaryWriter and
' BinaryReader. The outer layout is an Int32 star count, then for each star an Int32 byte length
' followed by that many bytes. This lets Deserialize hand each star's own slice to
' DeserializeStar. SerializeStar and DeserializeStar must list the fields in the same order and
' with the same binary widths, because a field added to one but not the other shifts every later
' read. Strings go through the WriteNullableString and ReadNullableString pair, which puts a
' presence flag before each one.
Imports System.IO

Public Class PhoransoStarSerializer
    ''' <summary>
    ''' Serializes a list of PhoransoStar objects into a byte array.
    ''' </summary>
    ''' <param name="stars">The list of stars to serialize.</param>
    ''' <returns>A byte array representing the serialized star list.</returns>
    Public Shared Function Serialize(stars As List(Of FitsFile.PhoransoStar)) As Byte()
        ' The stream sits outside a Using block because ToArray is called after the writer's Using
        ' has closed it, and MemoryStream.ToArray still works on a closed stream.
        Dim stream As New MemoryStream()
        Using writer As New BinaryWriter(stream)
            ' Write the number of stars
            writer.Write(stars.Count)

            ' An empty list produces only the 4-byte zero count. Each star's length prefix bounds
            ' its record, so a reader never reads into the next star.
            For Each star In stars
                ' Serialize each PhoransoStar to a byte array
                Dim starBytes As Byte() = SerializeStar(star)

                ' Write the length of the serialized PhoransoStar
                writer.Write(starBytes.Length)

                ' Write the serialized PhoransoStar
                writer.Write(starBytes)
            Next
        End Using

        Return stream.ToArray()
    End Function

    ''' <summary>
    ''' Deserializes a byte array back into a list of PhoransoStar objects.
    ''' </summary>
    ''' <param name="data">Byte array representing the serialized star list.</param>
    ''' <returns>A list of PhoransoStar objects.</returns>
    Public Shared Function Deserialize(data As Byte()) As List(Of FitsFile.PhoransoStar)
        ' Data shorter than 4 bytes makes ReadInt32 throw EndOfStreamException, and nothing here
        ' catches it.
        Dim stars As New List(Of FitsFile.PhoransoStar)

        Using stream As New MemoryStream(data)
            Using reader As New BinaryReader(stream)
                ' Read the number of stars
                Dim count As Integer = reader.ReadInt32()

                ' A count of 0 skips the loop and returns an empty list.
                For i As Integer = 0 To count - 1
                    ' Read the length of the serialized PhoransoStar
                    Dim length As Integer = reader.ReadInt32()

                    ' Read the serialized PhoransoStar as a byte array and deserialize it
                    Dim starBytes As Byte() = reader.ReadBytes(length)
                    ' If data ends early, ReadBytes returns fewer than length bytes, so
                    ' DeserializeStar gets a shorter slice. Its guarded reads then give Nothing,
                    ' while its unguarded reads throw.
                    Dim star As FitsFile.PhoransoStar = DeserializeStar(starBytes)

                    stars.Add(star)
                Next
            End Using
        End Using

        Return stars
    End Function

    ''' <summary>
    ''' Writes one star's fields in fixed order. DeserializeStar reads X, Y, HFD and FWHM as Double,
    ''' snr as Int32 and flux as Int64, so the Write overload chosen for each property must produce
    ''' those same widths.
    ''' </summary>
    Private Shared Function SerializeStar(star As FitsFile.PhoransoStar) As Byte()
        Using stream As New MemoryStream()
            Using writer As New BinaryWriter(stream)
                ' Serialize each property of the PhoransoStar
                writer.Write(star.X)
                writer.Write(star.Y)
                writer.Write(star.HFD)
                writer.Write(star.FWHM)
                writer.Write(star.RAd)
                writer.Write(star.DEd)
                writer.Write(star.snr)
                writer.Write(star.flux)

                ' Serialize the string properties with a helper method that handles nulls
                WriteNullableString(writer, star.PCS?.Id)
                ' For other types, write a default value if PCS is null
                writer.Write(If(star.PCS IsNot Nothing, CInt(star.PCS.Source), 0))
                WriteNullableString(writer, star.PCS?.Label)
                ' When PCS is Nothing, every catalog field is still written, as 0, False or an
                ' absent-string flag. A star without PCS therefore fills the same slots and reads
                ' back with a new PCS holding those defaults. If(x?.RAd, 0) also turns a stored
                ' Nothing into 0, so Nothing and zero are not distinguished after a round trip.
                writer.Write(If(star.PCS?.RAd, 0))
                writer.Write(If(star.PCS?.DEd, 0))
                writer.Write(If(star.PCS?.TwoMassId, 0))
                writer.Write(If(star.PCS?.Jmag, 0))
                writer.Write(If(star.PCS?.Hmag, 0))
                writer.Write(If(star.PCS?.Kmag, 0))
                writer.Write(If(star.PCS?.J_sig, 0))
                writer.Write(If(star.PCS?.H_sig, 0))
                writer.Write(If(star.PCS?.K_sig, 0))
                writer.Write(If(star.PCS?.BigUmag, 0))
                writer.Write(If(star.PCS?.Bmag, 0))
                writer.Write(If(star.PCS?.Vmag, 0))
                writer.Write(If(star.PCS?.BigRmag, 0))
                writer.Write(If(star.PCS?.BigImag, 0))
                writer.Write(If(star.PCS?.umag, 0))
                writer.Write(If(star.PCS?.gmag, 0))
                writer.Write(If(star.PCS?.rmag, 0))
                writer.Write(If(star.PCS?.imag, 0))
                writer.Write(If(star.PCS?.zmag, 0))
                writer.Write(If(star.PCS?.BigU_sig, 0))
                writer.Write(If(star.PCS?.B_sig, 0))
                writer.Write(If(star.PCS?.V_sig, 0))
                writer.Write(If(star.PCS?.BigR_sig, 0))
                writer.Write(If(star.PCS?.BigI_sig, 0))
                writer.Write(If(star.PCS?.u_sig, 0))
                writer.Write(If(star.PCS?.g_sig, 0))
                writer.Write(If(star.PCS?.r_sig, 0))
                writer.Write(If(star.PCS?.i_sig, 0))
                writer.Write(If(star.PCS?.z_sig, 0))
                ' Each Boolean takes one byte, and a missing PCS writes False.
                writer.Write(If(star.PCS?.BigUcalc, False))
                writer.Write(If(star.PCS?.Bcalc, False))
                writer.Write(If(star.PCS?.Vcalc, False))
                writer.Write(If(star.PCS?.BigRcalc, False))
                writer.Write(If(star.PCS?.BigIcalc, False))
                writer.Write(If(star.PCS?.ucalc, False))
                writer.Write(If(star.PCS?.gcalc, False))
                writer.Write(If(star.PCS?.rcalc, False))
                writer.Write(If(star.PCS?.icalc, False))
                writer.Write(If(star.PCS?.zcalc, False))
                WriteNullableString(writer, star.PCS?.Comment)

                ' UCAC4CrossRefID is written last, after every PCS field, to match the final read
                ' in DeserializeStar.
                WriteNullableString(writer, star.UCAC4CrossRefID)
            End Using
            ' The writer's Using has already ended here, which flushes all buffered bytes into the
            ' stream before ToArray copies them.
            Return stream.ToArray()
        End Using
    End Function


    ''' <summary>
    ''' Reads one star from its own slice, so Position and Length refer to that star alone. The
    ''' Position &lt; Length guards fire only when this star's bytes run out, and then the guarded
    ''' nullable field becomes Nothing.
    ''' </summary>
    Private Shared Function DeserializeStar(data As Byte()) As FitsFile.PhoransoStar
        Using stream As New MemoryStream(data)
            Using reader As New BinaryReader(stream)
                ' Create a new PhoransoStar and deserialize each property
                Dim star As New FitsFile.PhoransoStar()

                star.X = reader.ReadDouble()
                star.Y = reader.ReadDouble()
                star.HFD = reader.ReadDouble()
                star.FWHM = reader.ReadDouble()
                ' Example: a slice that ends right after FWHM (4 doubles, 32 bytes) leaves RAd and
                ' DEd as Nothing, but the unguarded ReadInt32 for snr then throws.
                star.RAd = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.DEd = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.snr = reader.ReadInt32()
                star.flux = reader.ReadInt64()

                ' Initialize the PCS object before populating it
                star.PCS = New PhotometricCatalogBase.PCS()

                ' A PCS is always created, even for stars written without one, so callers get zero
                ' and False values rather than Nothing.
                star.PCS.Id = ReadNullableString(reader)
                ' CType to the enum does not check the range, so an unknown stored number becomes
                ' an undefined CatalogSource value.
                star.PCS.Source = CType(reader.ReadInt32(), PhotometricCatalogBase.CatalogSource)

                star.PCS.Label = ReadNullableString(reader)
                star.PCS.RAd = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.DEd = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                ' TwoMassId is read as a 4-byte Int32, so the writer's slot for it must also be
                ' four bytes.
                star.PCS.TwoMassId = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadInt32(), CType(Nothing, Integer?))

                star.PCS.Jmag = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.Hmag = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.Kmag = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.J_sig = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.H_sig = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.K_sig = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.BigUmag = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.Bmag = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.Vmag = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.BigRmag = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.BigImag = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.umag = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.gmag = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.rmag = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.imag = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.zmag = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.BigU_sig = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.B_sig = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.V_sig = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.BigR_sig = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.BigI_sig = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.u_sig = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.g_sig = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.r_sig = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.i_sig = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                star.PCS.z_sig = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadDouble(), CType(Nothing, Double?))
                ' The ten flags are read as single bytes with the same end-of-slice guard as the
                ' numeric fields.
                star.PCS.BigUcalc = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadBoolean(), CType(Nothing, Boolean?))
                star.PCS.Bcalc = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadBoolean(), CType(Nothing, Boolean?))
                star.PCS.Vcalc = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadBoolean(), CType(Nothing, Boolean?))
                star.PCS.BigRcalc = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadBoolean(), CType(Nothing, Boolean?))
                star.PCS.BigIcalc = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadBoolean(), CType(Nothing, Boolean?))
                star.PCS.ucalc = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadBoolean(), CType(Nothing, Boolean?))
                star.PCS.gcalc = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadBoolean(), CType(Nothing, Boolean?))
                star.PCS.rcalc = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadBoolean(), CType(Nothing, Boolean?))
                star.PCS.icalc = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadBoolean(), CType(Nothing, Boolean?))
                star.PCS.zcalc = If(reader.BaseStream.Position < reader.BaseStream.Length, reader.ReadBoolean(), CType(Nothing, Boolean?))
                ' This read has no guard, so a slice that ended earlier throws here rather than
                ' giving Nothing.
                star.PCS.Comment = ReadNullableString(reader)

                ' Deserialization of UCAC4CrossRefID
                star.UCAC4CrossRefID = ReadNullableString(reader)

                Return star
            End Using
        End Using
    End Function

    ' Helper method to write a string that may be null
    Private Shared Sub WriteNullableString(writer As BinaryWriter, value As String)
        ' The layout is one Boolean byte, followed only when it is True by BinaryWriter's
        ' length-prefixed UTF-8 string. An empty string is written as True plus a zero length, so
        ' it stays distinct from Nothing.
        If value IsNot Nothing Then
            writer.Write(True)
            writer.Write(value)
        Else
            writer.Write(False)
        End If
    End Sub

    ' Helper method to read a string that may be null
    Private Shared Function ReadNullableString(reader As BinaryReader) As String
        ' A False flag returns Nothing without reading further bytes, which keeps the reader
        ' aligned with WriteNullableString.
        If reader.ReadBoolean() Then
            Return reader.ReadString()
        End If
        Return Nothing
    End Function
End Class
