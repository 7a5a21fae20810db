''' <summary>
''' Writes a plain-text table of the FitsFile's pixel values in a square window around (xpos, ypos)
''' to the path given at construction. A first pass finds, for each column, the widest of its x
''' index and its values. A second pass writes the file name, a row of x indices, a dash rule and
''' one right-aligned row per y. Any exception yields False.
''' </summary>
Public Class FitsPrinter
    Private mFitsFile As FitsFile
    Private mPrintFile As String

    Public Sub New(tFitsFile As FitsFile, PrintFile As String)
        mFitsFile = tFitsFile
        mPrintFile = PrintFile
    End Sub

    Public Function PrintToFile(xpos As Double, ypos As Double, boxSize As Integer) As Boolean
        Try


            ' Columns run from xpos - boxSize/2 to xpos + boxSize/2 after conversion to Integer,
            ' so xpos 100 and boxSize 10 give x 95 to 105, which is 11 columns; the array's 20
            ' slots exceed that, and the spare slots stay 0.
            Dim maxStringLength(boxSize * 2 - 1) As Integer
            Dim runningInt As Integer = 0
            For i As Integer = (xpos - boxSize / 2) To (xpos + boxSize / 2)
                Dim mLength As Integer = i.ToString().Length
                For j As Integer = (ypos - boxSize / 2) To (ypos + boxSize / 2)
                    Dim DataLength As Double = mFitsFile.GetImageValueDouble(i, j).ToString().Length
                    If DataLength > mLength Then mLength = CInt(DataLength)
                Next
                maxStringLength(runningInt) = mLength
                runningInt += 1
            Next
            ' Reset so the header row reuses the widths in the order they were measured.
            runningInt = 0

            Using writer As New IO.StreamWriter(mPrintFile)
                writer.WriteLine(mFitsFile.FileName)
                writer.WriteLine(" ")
                writer.Write("    ")
                For i As Integer = (xpos - boxSize / 2) To (xpos + boxSize / 2)
                    Dim formattedString As String = i.ToString().PadLeft(maxStringLength(runningInt))
                    writer.Write(formattedString)
                    If runningInt < boxSize * 2 - 1 Then writer.Write(" ")
                    runningInt += 1
                Next
                writer.WriteLine()
                ' One dash per character of boxSize + 1 columns at the widest width plus a space:
                ' a widest width of 7 with boxSize 10 gives 11 * 8 = 88 dashes.
                writer.WriteLine(New String("-"c, (boxSize + 1) * (maxStringLength.Max + 1)))
                For j As Integer = (ypos - boxSize / 2) To (ypos + boxSize / 2)
                    ' Row numbers are padded to 3 characters; with the "|" they line up with the
                    ' 4-space header indent.
                    Dim formattedString As String = j.ToString().PadLeft(3)
                    writer.Write(formattedString & "|")
                    ' Reset for each row so every value is padded to the width of the header label
                    ' above it.
                    runningInt = 0
                    For i As Integer = (xpos - boxSize / 2) To (xpos + boxSize / 2)
                        formattedString = mFitsFile.GetImageValueDouble(i, j).ToString().PadLeft(maxStringLength(runningInt))
                        writer.Write(formattedString)
                        If runningInt < boxSize * 2 - 1 Then writer.Write(" ")
                        runningInt += 1
                    Next
                    writer.WriteLine()
                Next
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
