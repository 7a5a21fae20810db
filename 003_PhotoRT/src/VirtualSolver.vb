Imports MyFITS

''' <summary>
''' Solver that takes stars from a prepared list file beside the image instead of extracting them
''' itself.
''' </summary>
Public Class VirtualSolver
    Inherits AstrometricSolverBase

    Public Sub New(ByVal mPM As PersistentMemory, ByVal FitsFile As FitsFile)
        MyBase.New(mPM, FitsFile)
    End Sub

    Public Overrides Function Name() As String
        Return "VirtualSolver"
    End Function

    Public Function ExtractStarsOnly() As Boolean
        Dim extResultsFile As String

        Try
            ' The list file has the image's name with the extension swapped, so "m42.fts" is read
            ' from "m42.exs".
            extResultsFile = System.IO.Path.ChangeExtension(ParentFitsFile.FileName, ".exs")
            Dim maxPixValue As Double = Math.Abs(CInt(ParentFitsImage.Header.GetKeyValue("BITPIX")))
            maxPixValue = 2 ^ maxPixValue - 1

            Dim arcSec As Double = ImageScaleArcSec()
            Dim allStarLines() As String = IO.File.ReadAllLines(extResultsFile)

            If Base.IsSomething(ParentFitsFile.ParentIDCardForm) Then
                ParentFitsFile.ParentIDCardForm.ReportProgress("Loading stars...")
            End If

            ParentFitsFile.ListOfExtractedStars.Clear()

            Const COSMIC_RAY_FLAG As Long = &H46
            Const SATURATED_FLAG As Long = &H10
            Const REJECTED_FLAG As Long = &H20

            For Each line In allStarLines
                ' Fields are space separated: 0 X, 1 Y, 6 flux, 7 flags, 8 FWHM, 9 HFD. A line
                ' with fewer than ten fields, a blank one included, throws and the whole load
                ' returns False.
                Dim xparam() As String = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                ' Flags beyond the Int32 range make this narrowing throw, which also fails the
                ' whole load.
                Dim myFlags As Integer = CType(Convert.ToInt64(xparam(7)), Int32)

                ' A line with any bit of this mask set is dropped before the other checks.
                If ((myFlags And COSMIC_RAY_FLAG) > 0) Then
                    'extractions flagged this way are not taken in
                Else
                    'ensure that we don't allow in rejected stars
                    If ((myFlags And REJECTED_FLAG) <> 0) Then
                        Continue For
                    End If

                    Dim flux As Double = Convert.ToDouble(xparam(6))
                    'ensure we don't allow in those stars whose flux was not determined
                    If flux < 1 Then
                        Continue For
                    End If

                    Dim HFD As Double = Convert.ToDouble(xparam(9))
                    'ensure we don't allow in those stars whose HFD was not determined
                    If HFD < 1 Then
                        Continue For
                    End If

                    Dim FWHM As Double
                    'Yes it looks to be a good candidate, add it to our list of extracted items from this astro image
                    If (myFlags And SATURATED_FLAG) <> 0 Then
                        FWHM = -1 'tell subsequent calculations not to use it.
                    Else
                        'use computed FWHM
                        FWHM = Convert.ToDouble(xparam(8))
                    End If
                    Dim myStar As New FitsFile.PhoransoStar With
                        {.X = Convert.ToDouble(xparam(0)),
                        .Y = Convert.ToDouble(xparam(1)),
                        .flux = CLng(flux),
                        .FWHM = FWHM,
                        .HFD = HFD}

                    If HotPixelRemover.IsHotPixel(ParentFitsImage.Image, myStar.X, myStar.Y) Then
                        'ignore this hot pixel - it is a noiser not a star
                    Else
                        ParentFitsFile.ListOfExtractedStars.Add(myStar)
                    End If
                End If
            Next

            'limit list to 10000 brightest stars - for processor efficiency
            Const MAX_NBR_STARS As Integer = 10000
            If ParentFitsFile.ListOfExtractedStars.Count > MAX_NBR_STARS Then
                ' OrderByDescending is stable, so equal fluxes keep file order; 12000 candidates
                ' become the 10000 brightest.
                ParentFitsFile.ListOfExtractedStars = ParentFitsFile.ListOfExtractedStars.OrderByDescending(Function(s) s.flux).Take(MAX_NBR_STARS).ToList()
            End If

            ' Once deleted, a later read of the same image throws and returns False, so the loaded
            ' list is what keeps later calls working.
            Try
                'the extraction results file is no longer needed
                IO.File.Delete(extResultsFile)
            Catch ex As Exception
                'maybe it didn't exist - no issue
            End Try

            Return True
        Catch ex As Exception
            ' After a failure the list is emptied, so no partial set of stars is kept.
            ParentFitsFile.ListOfExtractedStars.Clear()
            Return False
        End Try
    End Function

    Public Overrides Function LoadExtractedStars() As Boolean

        If ParentFitsFile.ListOfExtractedStars.Count > 0 Then
            'we already have stars extracted
            Return True
        End If

        Return ExtractStarsOnly()

    End Function

    Public Overrides Function ComputeRaDecOfExtractedStars(ByVal PM As PersistentMemory) As Boolean
        ' A successful base step that leaves no stars is still reported as failure.
        If MyBase.ComputeRaDecOfExtractedStars(PM) Then
            If ParentFitsFile.ListOfExtractedStars.Count = 0 Then
                Return False
            End If
            Return True
        End If
        Return False
    End Function


End Class
