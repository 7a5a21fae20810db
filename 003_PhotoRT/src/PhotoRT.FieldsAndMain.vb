Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Management
Imports System.Threading
Imports System.Windows.Forms
Imports PhotoRT.PhotoRT
Imports UCAC4Reader.UCAC4
Imports System.Runtime.InteropServices

Partial Public Class PhotoRT : Inherits System.Windows.Forms.Form

#Region "Variables and New();"

    Public DebugLogger As Boolean = False                                                          'Set this as true if you want to check the DebugLogger for every function and potential problem child
    Public DebugMode As Boolean = False                                                            'Set this as true if you want to be in "debugmode," which dumps loads of information out when the program runs
    Public TM As Boolean = False                                                                   'Turns on transposer mode for charts
    Public LE As Boolean = False                                                                   'Logger Enabled; if true = want a logfile of all outputs this program does in the documents directory "Phoranso_Log.txt"
    Public PhoransoSettingsFile As String = "" 'means "documents\phoranso\settings.dat"
    Public PM As New PersistentMemory()                                ' Holds an array of persistent memory variables. Are shared between windows.
    Public ObsWins As New List(Of ObsWindow)                           ' the list of observing windows, useful if you open multiple windows
    Public DocumentsFolder As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Phoranso"
    Public ListOfIDCardForms As New List(Of IDCardForm)                ' the list of ID Cards, useful if you open multiple IDcard forms
    Public ListOfCalibrateFilesForms As New List(Of CalibrateFilesForm)  ' the list of CalibrateFiles form windows (only first one wired for now)
    Public CurrentDataBaseName As String = "Master"
    ''' <summary>
    ''' Captured at construction, so it holds the thread's culture from before anything in this
    ''' form changes it.
    ''' </summary>
    Private OldCulture As System.Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public UnhandledExceptionsCatcher As New CatchUnhandledExceptions()   'This exception catches unhandled errors that make the application hang only during the run-time.
    Public StarNameSeparator As String = "_"    ' the character in the star name that actually separates letters from numbers in the NAME field of an InstalledStar. e.g. "GSC 3165_1281" uses underscore
    Public Logger As New Logger()
    Public mySiLP As New SiLP()
    Public PhotometryMode As FitsFile.ePhotometryMode = FitsFile.ePhotometryMode.SingleFile     ' enums in ePhotometryMode are ("SingleFile","MultiFile","FolderFile")
    Public CM As New ColorManager                         ' only supports a single color manager
    Public LayoutFileWriter2 As New XmWriter              ' only supports a single writer object, not sure how to instance these yet
    Public LayoutFileReader2 As New XmReader              ' only supports a single reader object, not sure how to instance these yet
    Public ListOfPhotometryForms As New List(Of PhotometryForm)  ' the list of photometry forms (only first one wired for now)
    Public CLI As New CommandLineInterpreter()
    ''' <summary>
    ''' Measured once per form instance, during construction, and kept so later timings divide
    ''' by the same figure.
    ''' </summary>
    Public ClockSpeed As Int64 = Base.TheoreticalClockSpeed()  ' Only called once to get the theoretical clock speed to calibrate all measurements One clocks how many clicks it takes to do something
    Public BlindSolveIsRunning As Boolean = False         ' Need to use this flag to only allow one blind solve process at a time.
    Private Property mForm As New System.Windows.Forms.Form()
    Private ReadOnly STR00 As String = "Phoranso Registration Key information"
    Private ReadOnly STR01 As String = "Registration Key: "
    Private ReadOnly STR02 As String = "Hardware Fingerprint: "
    Private ReadOnly STR03 As String = "Expiration Date: "
    Private ReadOnly STR04 As String = "OK"
    Private ReadOnly STR10 As String = "Continue"
#End Region

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components is Nothing when the designer added no components. When disposing is
            ' False the call comes from the finalizer, and managed objects must not be
            ' touched.
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            ' In Finally so the base form is disposed even if components.Dispose throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub


    ' Required by the Windows Form Designer

    ''' <summary>
    ''' Field initializers run after MyBase.New and before InitializeComponent, so Logger, CM,
    ''' CLI and ClockSpeed are already set when designer code runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment for dialogs, the clipboard and
    ''' drag-and-drop.
    ''' </summary>
    <STAThread()>
    Public Shared Sub Main()
        ' Runs the My.Forms default instance, so other windows that reach this form through
        ' My.Forms share the same settings, lists and flags. Application.Run blocks until this
        ' window closes.
        Application.Run(My.Forms.PhotoRT)
    End Sub

End Class
