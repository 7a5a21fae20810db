Imports System.IO
Imports System.Security.Cryptography
Imports System.Drawing.Drawing2D

Imports NativeMethods
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization
Imports Newtonsoft.Json

Imports System.Runtime.InteropServices

Imports System.Management ' For CPU Information
Imports Accord
Imports Accord.MachineLearning
Imports Accord.Math
Imports Accord.Math.Decompositions
Imports Accord.Statistics

Imports FitsImageDecomposer
Imports System.Numerics
Imports OpenTK.Graphics.ES20
Imports CSharpFITS
Imports MyFITS


Partial Public Module Base


#Region "Operations on aZIPArchiveClass various"

	Public Sub DrawStringOutline(ByVal g As Graphics, ByVal theString As String, ByVal theFont As Font, ByVal theFontcolor As Color, ByVal theShadow As Boolean, ByVal x1 As Single, ByVal y1 As Single)

		With g
			.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
			.SmoothingMode = SmoothingMode.AntiAlias
			Using gp As New Drawing2D.GraphicsPath
				Using fnt As New Font(theFont.Name, theFont.Size, FontStyle.Regular)
					' The style and color of theFont are not used, and the path is always Regular.
					' x1 is moved 2 pixels right, and both coordinates are rounded to whole pixels
					' by the Point conversion.
					gp.AddString(theString, fnt.FontFamily, CInt(FontStyle.Regular), theFont.Size, New Point(x1 + 2, y1), StringFormat.GenericTypographic)
					If theShadow Then
						.FillPath(Brushes.LightGray, gp)
						' The offset is undone after the outline is drawn, so later drawing on the
						' same Graphics is not shifted.
						.TranslateTransform(-3, -3)
					End If
					' The fill is always yellow. theFontcolor only sets the outline pen.
					.FillPath(Brushes.Yellow, gp)
					Using outlinePen As New Pen(theFontcolor)
						.DrawPath(outlinePen, gp)
					End Using
					If theShadow Then
						.TranslateTransform(3, 3)
					End If
				End Using 'fnt
			End Using 'gp
		End With 'g
	End Sub


	' return name of obs file inside archive file ZipArchFileName
	Public Function ObsWinsFileName_FromZipArchiveName(ZipArchFileName As String) As String

		Dim zipObject As New aZipArchive
		Dim obsw_fileName = zipObject.ExtractNameOfObsWinFileInArchive(ZipArchFileName)

		' Return combined path
		Dim DirName As String = Path.GetFullPath(Path.GetDirectoryName(ZipArchFileName))
		If Not DirName.EndsWith(Path.DirectorySeparatorChar.ToString, StringComparison.Ordinal) Then
			DirName += Path.DirectorySeparatorChar
		End If
		' If obsw_fileName is an absolute path, Path.Combine returns it unchanged and the
		' archive's directory is ignored.
		Return Path.Combine(DirName, obsw_fileName)

	End Function


	Public Sub ZipArchive_DeleteObsWinsFile(ZipArchiveFile As String)
		Dim fPath As String = ObsWinsFileName_FromZipArchiveName(ZipArchiveFile)
		' File.Delete does not throw when the file is missing, but it does when its directory does
		' not exist.
		File.Delete(fPath)
	End Sub

#End Region


#Region "MasterImageItem serialization routines"

	Public Function Serialize_ListOf_ImageCalibration_MasterImageItems_ToXMLString(myList As List(Of ImageCalibration.MasterImageItem)) As String

		Dim writer As New StringWriter
		' A Nothing list throws here before anything is written.
		Dim XMLserializer As New XmlSerializer(myList.GetType)

		XMLserializer.Serialize(writer, myList)

		Return writer.ToString
	End Function

	Public Function Deserialize_ListOf_ImageCalibration_MasterImageItems_FromXMLString(data As String) As List(Of ImageCalibration.MasterImageItem)
		Dim XMLserializer As New XmlSerializer(GetType(List(Of ImageCalibration.MasterImageItem)))

		' An empty or malformed string makes Deserialize throw InvalidOperationException.
		Return CType(XMLserializer.Deserialize(New StringReader(data)), List(Of ImageCalibration.MasterImageItem))
	End Function

	Public Function SerializeListOfEphemerisObjectsToXMLString(myList As List(Of PersistentMemory.EphemObject)) As String

		Dim writer As New StringWriter
		Dim XMLserializer As New XmlSerializer(myList.GetType)

		XMLserializer.Serialize(writer, myList)

		Return writer.ToString
	End Function

	Public Function DeserializeListOfEphemerisObjectsFromXMLString(data As String) As List(Of PersistentMemory.EphemObject)

		Dim XMLserializer As New XmlSerializer(GetType(List(Of PersistentMemory.EphemObject)))

		Return CType(XMLserializer.Deserialize(New StringReader(data)), List(Of PersistentMemory.EphemObject))
	End Function

	Public Function SerializeArrayToXMLString(ByVal TheArray As Object) As String

		' Any failure, including a Nothing TheArray, is passed on to the caller.
		Try

			Dim retData As String
			Dim writer As New StringWriter
			Dim XMLserializer As New XmlSerializer(TheArray.GetType())

			XMLserializer.Serialize(writer, TheArray)
			retData = writer.ToString()

			writer.Flush()
			writer.Dispose()

			Return retData

		Catch ex As Exception
			Throw
		End Try

	End Function


#End Region


#Region "Variables"

	''' <summary>
	''' Toolstrip renderer so there will be no border around it. Suitable for the
	'''  ToolStripContainer in the main application
	''' </summary>
	''' <remarks></remarks>
	Public Class CustomToolStripProfessionalRenderer
		Inherits ToolStripProfessionalRenderer
		''' <summary>
		''' This override is empty so no border is painted. All other rendering stays with the base
		''' class.
		''' </summary>
		Protected Overrides Sub OnRenderToolStripBorder(ByVal e As ToolStripRenderEventArgs)
		End Sub
	End Class

#End Region


#Region "New user variable class"

	Public Class CustomUserVariable
		Property Data() As Double(,)
		''' <summary>
		''' Rows and Cols are set on their own and are not checked against the bounds of Data.
		''' </summary>
		Property Rows As Integer
		Property Cols As Integer
	End Class

#End Region

	' https://www.newtonsoft.com/json -- nuget
	Public Class Node
		Public Auid As String
		Public Ra As String
		Public Dec As String
		Public Label As String
		''' <summary>
		''' Magnitudes and errors are kept as strings, and no numeric parsing happens here.
		''' </summary>
		Public Bands As List(Of Band)
	End Class

	Public Class Band
		Public Name As String
		Public Mag As String
		Public ErrorValue As String
	End Class

	''' <summary>
	''' Async version of WaitAsync - have to do like this because the NISA compiler (really the nuget package) is so far, unable to
	'''   handle the AsyncVoid Sub call.
	''' </summary>
	Private Async Function WaitAsyncInt(ByVal seconds As Double) As Task
		' 2.5 seconds gives 2500 ms. CInt rounds half to even, so 0.0005 s gives 0 ms.
		Await Task.Delay(CInt(seconds * 1000)) ' In milliseconds
	End Function

	''' <summary>
	''' Async (non-blocking) pause in seconds
	''' </summary>
	''' <param name="seconds"></param>
	Public Async Function WaitAsync(ByVal seconds As Double) As Task
		' The caller pauses by awaiting the returned task, which also carries errors from the delay.
		Await WaitAsyncInt(seconds)
	End Function


#Region "Initialize and validate some user variables"


	Public Structure InitializeImageStatisticsParams
		Public FitsFileName As String
		Public ImageMin As Double
		Public ImageMax As Double
		Public ImageMedian As Double
		Public ImageMean As Double
		Public ImageStdv As Double
		Public FOVCalcPossible As Boolean
		Public TeleFocalLengthMm As Double
		Public CamPixelSizeMicron_X As Double
		Public CamPixelSizeMicron_Y As Double
		Public ImageWidthPixels As Integer
		Public ImageHeightPixels As Integer
		Public Binning_X As Integer
		Public Binning_Y As Integer
		Public PixelScaleX_ArcSecPerPixel As Double
		Public PixelScaleY_ArcSecPerPixel As Double
		Public ImageWidth_ArcMin As Double
		Public ImageHeight_ArcMin As Double
	End Structure


#End Region


End Module
