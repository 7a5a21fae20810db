Option Compare Text

Imports System.Collections.Specialized
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Public Class CommandLineInterpreter
    Private Const SW_HIDE = 0
    Private Const SW_SHOW = 5
    ' Windows API functions to show and hide the console window based on the command line parameters
    Private Declare Auto Function ShowWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nCmdShow As Int32) As Boolean
    Private Declare Auto Function GetConsoleWindow Lib "kernel32.dll" () As IntPtr
    ' Defines a Phoranso command
    Public Class Command
        Public Name As String
        ''' <summary>
        ''' LongName must also be the name of the method that runs the command.
        ''' </summary>
        Public LongName As String
        Public Description As String
        ' List of parameters that can be used with this command (can be empty list for commands with no parameters)
        Public ParametersList As New List(Of CommandLineInterpreter.Parameter)
    End Class

    ' Defines a Phoranso command's parameter
    Public Class Parameter
        Public ParentCommand As CommandLineInterpreter.Command  ' Pointer to the parent Phoranso command
        Public Name As String
        Public LongName As String
        Public Description As String
        Public IsOptional As Boolean            ' Indicates is parameter is optional (true) or mandatory (false)
        ''' <summary>
        ''' Within this class, DefaultValue is only read by Help. The command functions hard-code
        ''' their own defaults, so a default must be changed in both places.
        ''' </summary>
        Public DefaultValue As String           ' Contains the default value for an optional parameter if parameter not used in a command 
    End Class

    ' Defines a command and its parameters to be executed. A command can have 0 to N parameters
    Public Class ExecutableCommand
        Public CommandDef As Command
        ''' <summary>
        ''' Keys are the parameter strings as typed, including the leading "-".
        ''' </summary>
        Public Parameters As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    End Class

    ' List of Phoranso commands that can be executed by a Phoranso user on the Command Line 
    Private CommandsList As New List(Of Command)

    ' Defines a new valid Phoranso command providing its name, long name and description
    Private Sub DefCommand(ByVal CmdName As String, ByVal CmdLongName As String, ByVal CmdDescription As String)
        Dim NewCommand As New Command
        NewCommand.Name = CmdName
        NewCommand.LongName = CmdLongName
        NewCommand.Description = CmdDescription
        CommandsList.Add(NewCommand)            ' Add the new command to the list of valid Phoranso commands
    End Sub

    ' Verifies that a Phoranso command name is valid. Returns the Command object if valid, Nothing if not
    Private Function IsValidCommand(ByVal CmdName As String, ByRef TheCommand As CommandLineInterpreter.Command) As Boolean
        For Each Cmd As CommandLineInterpreter.Command In CommandsList
            If Cmd.Name.ToUpper = CmdName.ToUpper OrElse Cmd.LongName.ToUpper = CmdName.ToUpper Then
                TheCommand = Cmd
                Return True
            End If
        Next
        Return False
    End Function

    ' Converts the Short command's name into its Long format
    Private Function ConvertCommandNameToLongName(ByVal CmdName As String) As String
        For Each Cmd As CommandLineInterpreter.Command In CommandsList
            If Cmd.Name.ToUpper = CmdName.ToUpper OrElse Cmd.LongName.ToUpper = CmdName.ToUpper Then
                Return Cmd.LongName
            End If
        Next
        Return Nothing
    End Function

    ' Defines a new valid Phoranso command parameter, provided its parent command (name), its name, long name and description
    ' If the parameter is optional, it can indicate its default value by specifying the optional ParamDefaultValue parameter
    Private Sub DefParameter(ByVal ParentCommandName As String, ByVal ParamName As String, ByVal ParamLongName As String, ByVal ParamDescription As String, _
        Optional ByVal IsOptionalParam As Boolean = False, Optional ByVal ParamDefaultValue As String = "")
        Dim NewParameter As New CommandLineInterpreter.Parameter
        ' Search for the parent command object first
        Dim ParentCmd As CommandLineInterpreter.Command = Nothing
        For Each Cmd As Command In Me.CommandsList
            If Cmd.LongName.ToUpper = ParentCommandName.ToUpper OrElse Cmd.Name.ToUpper = ParentCommandName.ToUpper Then
                ParentCmd = Cmd
                Exit For
            End If
        Next
        ' When no command matches, the parameter is discarded without error.
        If IsSomething(ParentCmd) Then
            ' If the parent command is valid, add the new parameter
            NewParameter.ParentCommand = ParentCmd
            NewParameter.Name = ParamName
            NewParameter.LongName = ParamLongName
            NewParameter.Description = ParamDescription
            NewParameter.IsOptional = IsOptionalParam
            NewParameter.DefaultValue = ParamDefaultValue
            ParentCmd.ParametersList.Add(NewParameter)            ' Add the new parameter to the list of the parent's command parameters
        End If
    End Sub

    ' Function to verify if a parameter is valid for a specific command 
    Private Function IsValidParameter(ByVal Cmd As Command, ByVal ParamName As String) As Boolean
        Dim ConvertedParamName As String = StringRemoveFirstChar(ParamName)
        For Each Param As CommandLineInterpreter.Parameter In Cmd.ParametersList
            ' Option Compare Text makes this comparison ignore case, so the two sides do not need
            ' to share a case.
            If Param.Name.ToUpper = ConvertedParamName OrElse Param.LongName.ToUpper = ConvertedParamName Then
                Return True
            End If
        Next
        Return False
    End Function

    ' Retrieve the list of mandatory parameters for a given command
    Private Function RetrieveListOfMandatoryParameters(ByVal Cmd As Command) As List(Of CommandLineInterpreter.Parameter)
        Dim ListOfMandatoryParams As New List(Of CommandLineInterpreter.Parameter)
        ' Browse the command's parameters list and only keep the mandatory parameters
        For Each Param As CommandLineInterpreter.Parameter In Cmd.ParametersList
            If Param.IsOptional = False Then
                ListOfMandatoryParams.Add(Param)
            End If
        Next
        Return ListOfMandatoryParams
    End Function

    ' This function shows or hides the Console window based on the passed command line parameters
    ' If the application is launched while providing valid command line parameters, it will show the console and hide the main Phoranso forms
    ' If the first parameter does not start with a "-" sign, we assume we are in "normal" mode and no command line parameters were used 
    Private Function ManageConsoleWindow() As Boolean
        Dim BatchMode As Boolean = False
        ' GetConsoleWindow returns IntPtr.Zero when the process has no console, and ShowWindow
        ' then has no window to act on.
        Dim ConsoleHandle As IntPtr = GetConsoleWindow()
        Dim CmdLineParams As String() = System.Environment.GetCommandLineArgs()
        ' If there are command line parameters 
        If CmdLineParams.Count > 1 Then
            ' Shows console to display Photometry results
            ShowWindow(ConsoleHandle, SW_SHOW)
            BatchMode = True
        Else
            ShowWindow(ConsoleHandle, SW_HIDE)
        End If
        Return BatchMode
    End Function

    ' Check if Phoranso path has already been added to Windows PATH env variable for the current user
    ' If not, then add it. If not possible to add it, this method will silently fail
    ' This is done so the user will be able to execute commands from any folder
    Private Sub AddPhoransoToPATH()
        Try
            Dim PhoransoStartupPath As String = Application.StartupPath
            Dim pathVariable As String = Environment.GetEnvironmentVariable("Path", EnvironmentVariableTarget.User)
            ' Split the PATH variable into an array of directory paths
            Dim pathArray As String() = pathVariable.Split(";"c)
            Dim PhoransoFolderFound As Boolean = False
            ' Check if the desired directory is already in the PATH array
            For Each directory As String In pathArray
                ' Entries are compared as whole strings, ignoring case, with no path
                ' normalisation.
                If String.Equals(directory, PhoransoStartupPath, StringComparison.OrdinalIgnoreCase) Then
                    PhoransoFolderFound = True
                    Exit For
                End If
            Next
            ' Add desired directory to PATH if it not already exists
            If Not PhoransoFolderFound Then
                Dim newPathVariable As String = pathVariable & ";" & PhoransoStartupPath
                ' Only the stored user environment changes. Consoles already open keep their old
                ' PATH, so the folder is found only from command prompts started afterwards.
                Environment.SetEnvironmentVariable("Path", newPathVariable, EnvironmentVariableTarget.User)
            End If
        Catch ex As Exception
            ' Silently fail and continue
        End Try
    End Sub

    ' Parse the command line list of parameters provided to Phoranso before launching the Photometry calculations
    ' and validates all of them at once before any execution
    Public Function ParseAndExecute(ByVal args As String(), Optional ExecuteToo As Boolean = False) As Boolean
        ' Any exception while parsing returns False without a message.
        Try
            ' 1/ Break the command line into individual strings
            ' 2/ Search and analyze commands and parameters. If needed, this will allow breaking even a long string into multiple strings for commands or values 
            ' with spaces in them and not delimited by double quotes. This may be needed to more easily identify commands by searching for the pattern: ..." "-... 
            ' This will break "My path" "-CG My calib" into "My" "path" "-CG" "My calib"
            Dim RevisedCmdLine As New List(Of String)
            ' args(0) from GetCommandLineArgs is the executable path. With only that element,
            ' nothing is collected and the function returns True.
            Dim i As Integer = 1    ' Skip first argument which is the executable name
            If args.Length > 1 Then
                ' The first argument is added as is and never joined with the strings after it, so
                ' the command name must be a single token.
                RevisedCmdLine.Add(args(i))        ' Add the potential first command into the revised list of commands and values
            End If
            i = 2               ' Point at the next argument to analyze
            ' Browse the command line to build a list of strings with potential commands and values
            ' This is done to ensure commands and values will not be separated due to e.g. spaces
            ' Simple commands or parameters / values with no spaces can always be identified because they start with a "-" sign
            ' Readjust commands or values that have been split into more than 1 adjacent strings
            While i < args.Length
                ' Strings starting with "-" are always kept separate, and each one ends a joined
                ' value.
                If args(i).StartsWith("-") Then
                    ' New command or parameter (if the current string starts with a "-" character)
                    RevisedCmdLine.Add(args(i))
                    i += 1  ' Skip to next string
                Else
                    ' Potentially a command or value that was split in 2 adjacent strings, due to spaces inside. Or just a value we will find afterwhile
                    Dim PotentialCommandOrValue As String = args(i)
                    i += 1  ' Skip to next string
                    ' Search for additional strings to be concatened to this value
                    While (i < args.Length) AndAlso (Not args(i).StartsWith("-")) AndAlso Not CommandsList.Any(Function(c) c.Name = args(i) OrElse c.LongName = args(i))
                        PotentialCommandOrValue &= " " & args(i)
                        i += 1
                    End While
                    ' We found a command or value that was split in 2 or more strings. Bring it together in 1 single string
                    PotentialCommandOrValue = PotentialCommandOrValue.Replace(ChrW(8221), "")
                    PotentialCommandOrValue = PotentialCommandOrValue.Replace(ChrW(8220), "")
                    RevisedCmdLine.Add(PotentialCommandOrValue)
                End If
            End While

            ' Gather list of command and parameters from the command line
            ' Put it in the format: -Command -P1 V1 -P2 V2 .... 
            Dim ExecutableCmdsList As New List(Of ExecutableCommand)
            Dim CurrentCommand As ExecutableCommand = Nothing
            For looper As Integer = 0 To RevisedCmdLine.Count - 1
                ' Classify the current string as an executable command or as a parameter or a value 
                Dim Value As String = RevisedCmdLine(looper)
                ' Commands are recognised only without a leading "-". "PH" starts a command, while
                ' "-PH" is treated as a parameter of the current command.
                Dim Cmd As Command = CommandsList.FirstOrDefault(Function(c) _
                        String.Equals(c.Name, Value, StringComparison.OrdinalIgnoreCase) OrElse _
                        String.Equals(c.LongName, Value, StringComparison.OrdinalIgnoreCase))
                If Cmd IsNot Nothing Then
                    CurrentCommand = New ExecutableCommand
                    CurrentCommand.CommandDef = Cmd
                    ExecutableCmdsList.Add(CurrentCommand)      ' Add the command to the list
                Else
                    ' Check to see if it is a parameter. If yes, then check if the next string is a value. If yes, then store the parameter/value pair
                    If CurrentCommand IsNot Nothing Then
                        If Value.StartsWith("-") Then       '  If this is a parameter
                            Dim PotentialParam As String = Value
                            Dim PotentialValue As String = ""
                            ' A parameter at the very end gets an empty value. An empty value
                            ' still counts as present for the mandatory check.
                            If looper + 1 < RevisedCmdLine.Count Then
                                Dim FollowingString As String = RevisedCmdLine(looper + 1)
                                ' If the next string is not a command's short name, it is to be considered as a value
                                Dim FoundPotentialValue As Boolean = CommandsList.Any(Function(c) String.Equals(c.Name, FollowingString, StringComparison.OrdinalIgnoreCase))
                                If Not FoundPotentialValue Then
                                    PotentialValue = FollowingString
                                    looper += 1             ' Skip to the string following the value
                                End If
                            End If
                            ' Add the parameter and its value into the ExecutableCommand object
                            If Not CurrentCommand.Parameters.ContainsKey(PotentialParam) Then
                                CurrentCommand.Parameters.Add(PotentialParam, PotentialValue)
                            End If
                        End If
                    End If
                End If
            Next

            ' Execute all commands found 
            Dim PrintStartMessage As Boolean = True
            ' Example: exe "PH" "-SF" "C:\My" "Data" "-LM" "True" gives one command, PH, with
            ' {-SF: "C:\My Data", -LM: "True"}. It is passed on as ["PH", "-SF", "C:\My Data",
            ' "-LM", "True"].
            For Each Cmd As ExecutableCommand In ExecutableCmdsList
                Dim ExecutableCmd As New List(Of String)
                ExecutableCmd.Add(Cmd.CommandDef.Name)
                ' Create a list of strings starting with the command name followed by each of the parameters and their value
                For Each kvp As KeyValuePair(Of String, String) In Cmd.Parameters
                    ExecutableCmd.Add(kvp.Key)
                    ' Carets are trimmed before whitespace, so "path ^" becomes "path" but "path^
                    ' " becomes "path^". ^ is the cmd.exe escape and line-continuation character.
                    ExecutableCmd.Add(kvp.Value.TrimEnd("^"c).Trim)
                Next
                ' Execute one command
                Dim CommandSucceeded As Boolean = ParseAndExecute_Int(ExecutableCmd.ToArray, ExecuteToo, PrintStartMessage)
                PrintStartMessage = False
                ' Commands are handled one at a time in command-line order, and the first failure
                ' stops the loop. When ExecuteToo is True, earlier commands have already run by
                ' the time a later one fails validation.
                If Not CommandSucceeded Then
                    Return False
                End If
            Next
            Return True
        Catch ex As Exception
            ' Any exception in the parameters list handling is considered as invalid parameters
            Return False
        End Try
    End Function

    ' Parse the command line list of parameters provided to Phoranso, validates them and executes them
    ' If ExecuteToo is False, the parameters are only parsed and not executed. 
    ' If ExecuteToo is True, then the method will also execute the commands
    Private Function ParseAndExecute_Int(ByVal args As String(), ByVal ExecuteToo As Boolean, ByVal PrintStartMessage As Boolean) As Boolean
        Dim CmdName As String
        Try
            ' The launch message is printed only on the validation pass, and through
            ' PrintStartMessage only for the first command.
            If ExecuteToo = False Then
                If PrintStartMessage Then
                    PrintMessageToStdOut("Launching Phoranso...")
                End If
            End If
            Dim OverallStatus As Boolean = True
            Dim CommandIsValid As Boolean = True
            If args.Count = 0 Then
                Return True
            End If
            If Left(args(0), 1) = "-" Then
                CmdName = StringRemoveFirstChar(args(0))
            Else
                CmdName = args(0)
            End If
            ' Validate if command itself is valid
            Dim ValidCmd As Command
            CommandIsValid = IsValidCommand(CmdName, ValidCmd)
            ' Validate individually the parameters passed 
            Dim ParamsValues As New Specialized.NameValueCollection
            If CommandIsValid Then
                ' Verify if command's parameters names and values are valid 
                For looper As Integer = 1 To args.Count - 1 Step +2
                    ParamsValues.Add(args(looper), args(looper + 1))   ' loop through all the parameters passed (1 by 1) and identify if they are valid 
                Next
                For Each keyName In ParamsValues.Keys
                    ' Validate each param and their value (including correct data type) for the passed command
                    OverallStatus = OverallStatus AndAlso IsValidParameter(ValidCmd, keyName.ToString)
                    If OverallStatus = False Then
                        PrintMessageToStdOut("Invalid parameter: " & keyName.ToString & " for command: " & CmdName)
                        Return False
                    End If
                Next
            Else
                PrintMessageToStdOut("Invalid command: " & CmdName)
                Return False
            End If

            ' Ensure all mandatory parameters are passed 
            Dim ValidParamsList As New List(Of Parameter)
            ValidParamsList = RetrieveListOfMandatoryParameters(ValidCmd)
            For Each ValidParam As Parameter In ValidParamsList
                Dim ParamFound As Boolean = False
                For Each keyName In ParamsValues.Keys
                    ' Either the short or the long form, prefixed with "-", satisfies the check,
                    ' in any case through Option Compare Text. Only presence is checked, not the
                    ' value.
                    If keyName.ToString.ToUpper = "-" & ValidParam.Name OrElse keyName.ToString.ToUpper = "-" & ValidParam.LongName Then
                        ParamFound = True
                        Exit For
                    End If
                Next
                If ParamFound = False Then
                    PrintMessageToStdOut("Mandatory parameter: -" & ValidParam.LongName & " not found for command: " & CmdName)
                    Return False
                End If
            Next

            ' All Ok, let's execute the command with the parameters passed
            If ExecuteToo Then
                ' CallByName runs the method whose name equals the command's long name, so every
                ' LongName given to DefCommand must match a Public function of this class that
                ' takes a NameValueCollection and returns Boolean. A missing or renamed method
                ' throws, and the catch below reports it as invalid parameters.
                Return CallByName(Me, ConvertCommandNameToLongName(CmdName), CallType.Method, ParamsValues)
            Else
                Return True
            End If
        Catch ex As Exception
            ' Any exception in the parameters list handling is considered as invalid parameters
            PrintMessageToStdOut("Invalid parameters for command: " & CmdName)
            Return False
        End Try
    End Function


    ' Initialize the list of commands and parameters that can be executed by a Phoranso user through the Command Line 
    Public Sub Init()
        Try
            ' This variable determines if we are in batch mode (if any command line parameters were passed when launching the current Phoranso session) or not 
            My.Forms.PhotoRT.BatchMode = ManageConsoleWindow()

            ' Define Phoranso commands and parameters to be recognized as Valid commands 
            DefCommand("h", "Help", "Displays help information about the Phoranso command line options")
            DefCommand("v", "Version", "Displays Phoranso version number")

            DefCommand("CF", "CalibrateFiles", "Calibrates science images by applying bias-dark-flat corrections")
            ' DefParameter drops a parameter whose parent is not defined yet, so each DefCommand
            ' must come before its parameters.
            DefParameter("CF", "SF", "ScienceFolder", "Folder with science images")
            DefParameter("CF", "CG", "CalibrationGroup", "Name of the Calibration Group to be used for calibrating science images")
            DefParameter("CF", "CIF", "CalibratedImagesFolder", "Subfolder to store calibrated images", True, "Calibrated")
            DefParameter("CF", "UCI", "UsedCalibrationImages", "Subfolder to store the calibration group images used during calibration", True, "Masterfiles")
            DefParameter("CF", "CD", "CalibrationMethod", "Method to be used during calibration. Choose from Standard, Advanced or Custom")
            DefParameter("CF", "CCM", "CalibrationCustomMethod", "Applicable when Custom calibration is selected. Defines the custom method to be applied. Currently only one option supported, which is FlatCalibrationOnly", True, "CalibrateUsingFlatsOnly")
            DefParameter("CF", "SOL", "Solve", "Solve images after calibration", True, "False")
            DefParameter("CF", "V", "Verbose", "Shows calibration progress in the Command Prompt", True, "True")
            DefParameter("CF", "ERR", "ErrorsOnly", "Show errors only when Verbose is selected", True, "False")

            DefCommand("PH", "Photometry", "Calibrates, solves and does photometric reduction of a folder with (incoming) science images")
            DefParameter("PH", "SF", "ScienceFolder", "Folder with incoming science images")
            DefParameter("PH", "CG", "CalibrationGroup", "Name of the Calibration Group to be used for calibrating science images", True, "")
            DefParameter("PH", "CIF", "CalibratedImagesFolder", "Subfolder to store calibrated images", True, "Calibrated")
            DefParameter("PH", "UCI", "UsedCalibrationImages", "Subfolder to store the calibration group images used during calibration", True, "Masterfiles")
            DefParameter("PH", "RF", "ReportsFolder", "Subfolder to store photometric reports", True, "Reports")
            DefParameter("PH", "CD", "CalibrationMethod", "Method to be used during calibration. Choose from Standard, Advanced or Custom", True, "Standard")
            DefParameter("PH", "RD", "ReportDelay", "Create Reports if no new science images are added to ScienceFolder during ReportDelay minutes", True, "1")
            DefParameter("PH", "SA", "StopAt", "Create Reports if no new science images are added to ScienceFolder by the specified date and time (UT)", True, "-1")
            DefParameter("PH", "LM", "LiveMode", "Run Photometry in Live mode keeping an eye on incoming science images", True, "False")
            DefParameter("PH", "CM", "CleanMemory", "Clean Photometric memory upon Reports generation", True, "True")
            DefParameter("PH", "SS", "SkipSolving", "Skip solving image if solving info is present in image", True, "True")
            DefParameter("PH", "V", "Verbose", "Shows the progress of the science images processing in the Command Prompt", True, "True")
            DefParameter("PH", "ERR", "ErrorsOnly", "Show errors only when Verbose is selected", True, "False")

            DefCommand("LS", "LoadSettings", "Loads Phoranso settings from a Settings file")
            DefParameter("LS", "SF", "SettingsFile", "Settings file to be loaded")

            DefCommand("CI", "CombineImages", "Combines multiple source images to generate new images. Processes images folder based")
            DefParameter("CI", "SF", "SourceFolder", "Folder contaning images to be combined")
            DefParameter("CI", "DF", "DestinationFolder", "Folder where the combined images will be saved")
            DefParameter("CI", "CFP", "CombinedFilenamePrefix", "Prefix to add to the names of the combined images", True, "")
            DefParameter("CI", "MO", "MathOperator", "Operator used for combining images. Choose from Sum, Average, Median or SigmaClipping")
            DefParameter("CI", "SV", "SigmaValue", "Sigma value applied when using SigmaClipping as MathOperator", True, "3")
            DefParameter("CI", "NO", "Normalize", "Normalize images before combining", True, "False")
            DefParameter("CI", "ST", "Stack", "Stack/alignThi images while combining", True, "False")
            DefParameter("CI", "IG", "NbrImagesToGroup", "Number of source images to combine into a single output image")
            DefParameter("CI", "V", "Verbose", "Display progress details in the Command Prompt while processing", True, "True")

            ' This runs on every start, GUI or batch, and its own failures are swallowed.
            AddPhoransoToPATH()

            ' Handle the arguments passed from the command line
            If My.Forms.PhotoRT.BatchMode Then
                ' ExecuteToo keeps its default of False, so this call only validates the command
                ' line and prints the launch message. No command runs here. A False result closes
                ' the program without an error message.
                If ParseAndExecute(System.Environment.GetCommandLineArgs) = False Then
                    My.Forms.PhotoRT.ExitPhoranso()     ' Silently exit Phoranso if invalid commands 
                End If
            End If

        Catch ex As Exception
            ' No error message to display to the user. Just ignore potential errors
        End Try
    End Sub

    ' List of Commands implematation (in alphabetical order)

    Public Function Version(ParamsList As Specialized.NameValueCollection) As Boolean
        PrintMessageToStdOut(ConvertPhoransoProductVersionToAutoUpdaterVersion)
        Return True
    End Function

    Public Function Help(ParamsList As Specialized.NameValueCollection) As Boolean
        PrintMessageToStdOut("Phoranso " & ConvertPhoransoProductVersionToAutoUpdaterVersion & "   https://www.photometry-app.example")
        PrintMessageToStdOut(" ")
        PrintMessageToStdOut("Usage: ")
        PrintMessageToStdOut(" Supported commands:")
        PrintMessageToStdOut(" -------------------")
        For Each Cmd As Command In CommandsList
            PrintMessageToStdOut("   " & Cmd.LongName & " (" & Cmd.Name & ") : " & Cmd.Description)
        Next
        PrintMessageToStdOut(" ")
        PrintMessageToStdOut("   Example: ""Phoranso Version"" will display the version number of your Phoranso executable")
        PrintMessageToStdOut("   Example: ""Phoranso v"" does the same")
        PrintMessageToStdOut(" ")
        PrintMessageToStdOut(" Commands with parameters:")
        PrintMessageToStdOut(" -------------------------")
        For Each Cmd As Command In CommandsList
            If Cmd.ParametersList.Count > 0 Then
                PrintMessageToStdOut("   " & Cmd.LongName & " (" & Cmd.Name & ") : " & Cmd.Description)
                For Each Param As Parameter In Cmd.ParametersList
                    PrintMessageToStdOut("     -" & Param.LongName & " (-" & Param.Name & ") : " & Param.Description)
                    If Param.IsOptional Then
                        PrintMessageToStdOut("      [Optional, default value = """ & Param.DefaultValue & """]")
                    End If
                Next
                PrintMessageToStdOut(" ")
            End If
        Next
        PrintMessageToStdOut("   Example: ""Phoranso Photometry -SF ""C:\ScienceImages\2023 Apr 29"" -CG ""Apr 2023 Calib Group"" -RD 2 -LM True -V True""")
        PrintMessageToStdOut("            will process all existing and incoming science images in the folder ""C:\ScienceImages\2023 Apr 29"" ")
        PrintMessageToStdOut("            and its subfolders. Calibration will be done using the Standard calibration method with master images part of ""Apr 2023 Calib Group""")
        PrintMessageToStdOut("            Calibrated images will be stored in the default subfolder ""Calibrated"" ")
        PrintMessageToStdOut("            The used calibration group images will be stored in the default subfolder ""Masterfiles""")
        PrintMessageToStdOut("            Photometric reports will be stored in the default subfolder ""Reports""")
        PrintMessageToStdOut("            and will be produced if no more new science images are added to the science folder")
        PrintMessageToStdOut("            during 2 minutes. The Photometric memory will be cleaned once the Reports have been generated")
        PrintMessageToStdOut("            We display a log window to monitor the progress of the science images processing")
        Return True
    End Function

    Public Function CalibrateFiles(ParamsList As Specialized.NameValueCollection) As Boolean
        Try
            ' Set up defaults, just in case they are not masked out by "User Selected Parameters"
            Dim RawImagesFolder_TB As String
            Dim CalibrationGroupName_TB As String
            Dim CalibratedFilesFolder_TB As String = "Calibrated"
            Dim MasterFilesFolder_TB As String = "Masterfiles"
            Dim CalibrationMethod As String
            Dim CustomCalibrationMethod As String = "CalibrateUsingFlatsOnly"
            Dim Verbose As Boolean = True
            Dim ErrorsOnly As Boolean = False
            Dim Solve As Boolean = False
            ' Get "User Selected Parameters"
            For Each UserSelection In ParamsList
                ' Select Case follows Option Compare Text, so "-sf" matches "-SF". Unlisted keys
                ' are ignored. If both the short and long form were given, both cases run and the
                ' value read last is kept.
                Select Case UserSelection
                    Case "-SF", "-ScienceFolder"
                        RawImagesFolder_TB = ParamsList.GetValues(UserSelection)(0)
                    Case "-CG", "-CalibrationGroup"
                        CalibrationGroupName_TB = ParamsList.GetValues(UserSelection)(0)
                    Case "-CIF", "-CalibratedImagesFolder"
                        CalibratedFilesFolder_TB = ParamsList.GetValues(UserSelection)(0)
                    Case "-UCI", "-UsedCalibrationImages"
                        MasterFilesFolder_TB = ParamsList.GetValues(UserSelection)(0)
                    Case "-CD", "-CalibrationMethod"
                        CalibrationMethod = ParamsList.GetValues(UserSelection)(0)
                    Case "-CCM", "-CustomCalibrationMethod"
                        CustomCalibrationMethod = ParamsList.GetValues(UserSelection)(0)
                    Case "-SOL", "-Solve"
                        Solve = TrueFalseToTF(ParamsList.GetValues(UserSelection)(0))
                    Case "-V", "-Verbose"
                        Verbose = TrueFalseToTF(ParamsList.GetValues(UserSelection)(0))
                    Case "-ERR", "-ErrorsOnly"
                        ErrorsOnly = TrueFalseToTF(ParamsList.GetValues(UserSelection)(0))
                End Select
            Next
            ' Prepare the CalibrateFilesForm form before calling the appropriate event 
            Dim CalibrateFilesForm As New CalibrateFilesForm
            CalibrateFilesForm.RawImagesFolder_TB.Text = RawImagesFolder_TB
            CalibrateFilesForm.CalibrationGroupName_TB.Text = CalibrationGroupName_TB
            CalibrateFilesForm.CalibratedFilesFolder_TB.Text = CalibratedFilesFolder_TB
            CalibrateFilesForm.MasterFilesFolder_TB.Text = MasterFilesFolder_TB
            ' Values other than Standard, Advanced or Custom, in any case, leave the radio buttons
            ' as the form sets them.
            Select Case CalibrationMethod.ToUpper
                Case "STANDARD"
                    CalibrateFilesForm.StandardCalibration_RB.Checked = True
                Case "ADVANCED"
                    CalibrateFilesForm.AdvancedCalibration_RB.Checked = True
                Case "CUSTOM"
                    CalibrateFilesForm.CustomCalibration_RB.Checked = True
            End Select
            ' Only "CalibrateUsingFlatsOnly", in any case, selects index 0. Any other value leaves
            ' the combo box untouched.
            Select Case CustomCalibrationMethod.ToUpper
                Case "CalibrateUsingFlatsOnly".ToUpper
                    CalibrateFilesForm.CustomCalibration_CB.SelectedIndex = 0   ' "CalibrateUsingFlatsOnly"
            End Select
            CalibrateFilesForm.SolveDuringCalibration_CB.Checked = Solve
            CalibrateFilesForm.LogErrorsOnly_CB.Checked = ErrorsOnly
            ' CalibrateVariables will store the CalibrateFiles variables to be passed to the calibration BGW(only)
            Dim CalibrateVariables As New CalibrateFilesForm.VariablesToBePassedToBGW
            ' Populate global variables of the Calibration form from the values of the form
            ' This is to handle cases where control changed events would override values passed from CalibrateVariables
            CalibrateFilesForm.PopulateGlobals(CalibrateVariables)
            ' Create the custom logger for this command line session 
            Dim ImageCalibLogger As New Logger
            ImageCalibLogger.Init(RawImagesFolder_TB & LogFileName("\PhoransoPhotometryLog_"), Nothing, True)
            ' The calibration object is fed from CalibrateVariables, not from the local strings.
            ' The control assignments above must therefore come before PopulateGlobals.
            Dim ImageCalibration As New ImageCalibration(CalibrateVariables.RawImagesFolderTBText, ImageCalibLogger)
            ImageCalibration.CalibratedFilesFolderName = CalibrateVariables.CalibratedFilesFolderName
            ImageCalibration.MasterFilesFolderName = CalibrateVariables.MasterFilesFolderName
            ImageCalibration.ParentCalibrateFilesForm = CalibrateVariables.ParentCalibrateFilesForm
            ImageCalibration.SolveDuringCalibration = CalibrateVariables.SolveDuringCalibration
            PrintMessageToStdOut("Calibrating files...")
            ImageCalibration.CalibrateImages(Nothing, Nothing, False, CalibrateVariables, Verbose)
            PrintMessageToStdOut("Calibrate files command completed")
            Return True
        Catch ex As Exception
            PrintMessageToStdOut("ERROR: " & ex.Message)
            Return False
        End Try
    End Function

    Public Function CombineImages(ParamsList As Specialized.NameValueCollection) As Boolean
        Try
            ' Initialize parameter variables to default values required due to the fact that some params are optional
            ' Get "User Selected Parameters"
            Dim SourceFolder_TB As String
            Dim DestinationFolder_TB As String
            Dim CombinedFilename_TB As String
            Dim MathOperator As String
            Dim SigmaValue As Double = 3
            Dim Normalize As Boolean
            Dim Stack As Boolean
            Dim NbrImagesToGroup As Integer
            Dim Verbose As Boolean = True
            For Each UserSelection In ParamsList
                Select Case UserSelection
                    Case "-SF", "-SourceFolder"
                        SourceFolder_TB = ParamsList.GetValues(UserSelection)(0)
                    Case "-DF", "-DestinationFolder"
                        DestinationFolder_TB = ParamsList.GetValues(UserSelection)(0)
                    Case "-CFP", "-CombinedFilenamePrefix"
                        CombinedFilename_TB = ParamsList.GetValues(UserSelection)(0)
                    Case "-MO", "-MathOperator"
                        MathOperator = ParamsList.GetValues(UserSelection)(0)
                    Case "-SV", "-SigmaValue"
                        ' CDbl parses with the current culture's number format. Non-numeric text
                        ' throws, and the command ends with an ERROR line.
                        SigmaValue = CDbl(ParamsList.GetValues(UserSelection)(0))
                    Case "-NO", "-Normalize"
                        Normalize = TrueFalseToTF(ParamsList.GetValues(UserSelection)(0))
                    Case "-ST", "-Stack"
                        Stack = TrueFalseToTF(ParamsList.GetValues(UserSelection)(0))
                    Case "-IG", "-NbrImagesToGroup"
                        ' Int rounds down: "2.7" gives 2 and "-2.5" gives -3.
                        NbrImagesToGroup = Int(ParamsList.GetValues(UserSelection)(0))
                    Case "-V", "-Verbose"
                        Verbose = TrueFalseToTF(ParamsList.GetValues(UserSelection)(0))
                End Select
            Next
            ' Prepare the ImageMathForm form before calling the appropriate Event handler
            Dim ImageMathForm_AdvancedProcessing As New ImageMathForm
            ImageMathForm_AdvancedProcessing.AdvancedFolder_SourceFolder_TB.Text = SourceFolder_TB
            ImageMathForm_AdvancedProcessing.AdvancedFolder_DestinationFolder_TB.Text = DestinationFolder_TB
            ImageMathForm_AdvancedProcessing.AdvancedFolder_CombinedFileName_TB.Text = CombinedFilename_TB
            ' Only "Sum", "Mean" or "Average", "Median" and "Sigma Mean" or "SigmaClipping" (any
            ' case) change the selection, and the item is always set in the form's spelling.
            ' Other text leaves the form's own selection.
            Select Case MathOperator
                Case "Sum"
                    ImageMathForm_AdvancedProcessing.AdvancedFolder_MathOperator_CB.SelectedItem = "Sum"
                Case "Mean", "Average"
                    ImageMathForm_AdvancedProcessing.AdvancedFolder_MathOperator_CB.SelectedItem = "Mean"
                Case "Median"
                    ImageMathForm_AdvancedProcessing.AdvancedFolder_MathOperator_CB.SelectedItem = "Median"
                Case "Sigma Mean", "SigmaClipping"
                    ImageMathForm_AdvancedProcessing.AdvancedFolder_MathOperator_CB.SelectedItem = "Sigma Mean"
            End Select
            ImageMathForm_AdvancedProcessing.AdvancedFolder_SigmaValue_TB.Text = SigmaValue
            ImageMathForm_AdvancedProcessing.AdvancedFolder_Normalize_CB.Checked = Normalize
            ImageMathForm_AdvancedProcessing.AdvancedFolder_Stack_CB.Checked = Stack
            ' Setting NumericUpDown.Value outside its Minimum..Maximum throws
            ' ArgumentOutOfRangeException. It is caught below and reported as an ERROR line.
            ImageMathForm_AdvancedProcessing.AdvancedFolder_Grouping_UD.Value = NbrImagesToGroup
            ' Launch image combining processing 
            PrintMessageToStdOut("Combining images... ")
            PrintMessageToStdOut(" ")
            ' Processing takes the local folder and group size directly, not the text box values.
            ImageMathForm_AdvancedProcessing.ProcessFilesInGroups(SourceFolder_TB, NbrImagesToGroup, Verbose)
            PrintMessageToStdOut("Combine images command completed")
            Return True
        Catch ex As Exception
            PrintMessageToStdOut("ERROR: " & ex.Message)
            Return False
        End Try
    End Function

    ' Launch the Command-Line Photometry Phase 
    Public Function Photometry(ParamsList As Specialized.NameValueCollection) As Boolean
        Try
            ' Set up defaults, just in case they are not masked out by "User Selected Parameters"
            Dim ScienceFoldersTB As String
            Dim CalibratedImagesSubfolderTB As String = "Calibrated"
            Dim MasterFilesSubfolderTB As String = "Masterfiles"
            Dim ReportsSubFolderTB As String = "Reports"
            Dim CalibGroupNameTB As String = ""
            Dim CalibrationMethod As String = "Standard"
            Dim LiveModeWaitDurationUD As Integer = 1
            Dim StopAt As String = "-1"
            Dim LiveMode As Boolean = False
            Dim Verbose As Boolean = True
            Dim ErrorsOnly As Boolean = False
            Dim CleanMemory As Boolean = True
            Dim SkipSolving As Boolean = True
            ' Get "User Selected Parameters"
            For Each UserSelection In ParamsList
                Select Case UserSelection
                    Case "-SF", "-ScienceFolder"
                        ScienceFoldersTB = ParamsList.GetValues(UserSelection)(0)
                    Case "-CG", "-CalibrationGroup"
                        CalibGroupNameTB = ParamsList.GetValues(UserSelection)(0)
                    Case "-CIF", "-CalibratedImagesFolder"
                        CalibratedImagesSubfolderTB = ParamsList.GetValues(UserSelection)(0)
                    Case "-UCI", "-UsedCalibrationImages"
                        MasterFilesSubfolderTB = ParamsList.GetValues(UserSelection)(0)
                    Case "-RF", "-ReportsFolder"
                        ReportsSubFolderTB = ParamsList.GetValues(UserSelection)(0)
                    Case "-CD", "-CalibrationMethod"
                        CalibrationMethod = ParamsList.GetValues(UserSelection)(0)
                    Case "-RD", "-ReportDelay"
                        ' Int rounds down, so "1.9" minutes gives 1.
                        LiveModeWaitDurationUD = Int(ParamsList.GetValues(UserSelection)(0))
                    Case "-SA", "-StopAt"
                        StopAt = ParamsList.GetValues(UserSelection)(0)
                    Case "-LM", "-LiveMode"
                        LiveMode = TrueFalseToTF(ParamsList.GetValues(UserSelection)(0))
                    Case "-CM", "-CleanMemory"
                        CleanMemory = TrueFalseToTF(ParamsList.GetValues(UserSelection)(0))
                    Case "-SS", "-SkipSolving"
                        SkipSolving = TrueFalseToTF(ParamsList.GetValues(UserSelection)(0))
                    Case "-V", "-Verbose"
                        Verbose = TrueFalseToTF(ParamsList.GetValues(UserSelection)(0))
                    Case "-ERR", "-ErrorsOnly"
                        ErrorsOnly = TrueFalseToTF(ParamsList.GetValues(UserSelection)(0))
                End Select
            Next
            ' "Reports" has no directory part and is accepted. "Sub\Reports" gives "Sub" and
            ' "C:\Data\Reports" gives "C:\Data", so both are rejected.
            If System.IO.Path.GetDirectoryName(ReportsSubFolderTB) <> "" Then
                PrintMessageToStdOut("ERROR: -RF/-ReportsFolder has to be the name of a subfolder (e.g. Reports), not a full path " & ReportsSubFolderTB)
                Return False
            End If
            ' The PhotometryVariables will hold the Photometry control variables to be passed to the Photometry BGW(only)
            Dim PhotometryVariables As New PhotometryForm.VariablesToBePassedToPhotometryBGW
            ' Now prepare the PhotometryForm form before calling the Process command 
            Dim PhotometryForm As New PhotometryForm
            ' Force Batch Mode processing to true
            PhotometryVariables.BatchMode = True
            PhotometryVariables.ScienceFoldersTB = ScienceFoldersTB
            PhotometryVariables.CalibGroupNameTB = CalibGroupNameTB
            PhotometryVariables.CalibratedImagesSubfolderTB = CalibratedImagesSubfolderTB
            PhotometryVariables.MasterFilesSubfolderTB = MasterFilesSubfolderTB
            PhotometryVariables.ReportsSubfolderTB = ReportsSubFolderTB
            PhotometryVariables.LiveModeWaitDurationUD = LiveModeWaitDurationUD
            PhotometryVariables.LiveModeCB = LiveMode
            PhotometryVariables.CleanMemoryCB = CleanMemory
            PhotometryVariables.SkipSolvingCB = SkipSolving
            PhotometryVariables.PhotometryMode = FitsFile.ePhotometryMode.MultiFile
            ' Pass necessary parameters from the active Phoranso session to the command line instance of Phoranso
            PhotometryVariables.PM = My.Forms.PhotoRT.PM
            PhotometryVariables.IDCardsMemory = My.Forms.PhotoRT.mIDCardsMemory
            ' The photometry reads -SS from the settings, as the window's run does.
            PhotometryVariables.PM.MainLevel.SkipSolving = SkipSolving
            ' "-1" is the declared default and means no stop time. Any other value goes through
            ' CDate with the current culture, and text that is not a date throws and ends the
            ' command with an ERROR line. Exactly one of the two stop criteria is set True.
            If StopAt <> "-1" Then
                ' If the user decided to stop live processing at a specific point in time, then pass the appropriate Live mode stop criteria
                PhotometryVariables.PM.MainLevel.LiveModeStopDateTime = CDate(StopAt)
                PhotometryVariables.PM.MainLevel.LiveModeDurationChecked = False
                PhotometryVariables.PM.MainLevel.LiveModeStopTimeChecked = True
            Else
                ' If the user decided to stop live processing after a specific duration of inactivity, then pass the appropriate Live mode stop criteria
                PhotometryVariables.PM.MainLevel.LiveModeDurationChecked = True
                PhotometryVariables.PM.MainLevel.LiveModeStopTimeChecked = False
            End If
            ' An empty calibration group, which is the default, turns calibration off.
            PhotometryVariables.CalibrateScienceImagesCB = (CalibGroupNameTB <> "")   ' If No calib group for this photometry task, then no need to calibrate the science images
            PhotometryVariables.TempDocumentsFolder = My.Forms.PhotoRT.TempDocumentsFolder
            PhotometryVariables.DocumentsFolder = My.Forms.PhotoRT.DocumentsFolder

            ' Convert CalibrationMethod string to CalibrationMethod enum
            Select Case CalibrationMethod.ToLower
                Case "standard"
                    PhotometryVariables.CalibrationMethod = PersistentMemory.eCalibrationMethod.cStandard
                Case "advanced"
                    PhotometryVariables.CalibrationMethod = PersistentMemory.eCalibrationMethod.cAdvanced
                Case "custom"
                    PhotometryVariables.CalibrationMethod = PersistentMemory.eCalibrationMethod.cCustom     ' This method is not yet available for the Live mode 
            End Select
            ' Create the custom logger for this command line session 
            Dim PhotometryLogger As New Logger
            PhotometryLogger.Init(ScienceFoldersTB & LogFileName("\PhoransoPhotometryLog_"), Nothing, True)
            PhotometryForm.CalibrateImages_CalibrationGroupName_TB.Text = CalibGroupNameTB
            PhotometryForm.CalibratedFilesFolder_TB.Text = CalibratedImagesSubfolderTB
            PhotometryForm.MasterFilesFolder_TB.Text = MasterFilesSubfolderTB
            PhotometryForm.ReportsFolder_TB.Text = ReportsSubFolderTB
            PhotometryForm.LiveMode_CB.Checked = LiveMode
            PhotometryForm.CleanMemory_CB.Checked = CleanMemory
            PhotometryForm.Logger = PhotometryLogger
            ' This reads the same variable name that LoadSettings writes, so the settings file
            ' reported is the one stored by the most recent LoadSettings.
            My.Forms.PhotoRT.PhoransoSettingsFile = GetEnvVarStr("Phoranso_Latest_SettingsFilePath")
            PrintMessageToStdOut("Starting Photometry ... using Settingsfile: " & My.Forms.PhotoRT.PhoransoSettingsFile)
            PrintMessageToStdOut(" ")

            PrintMessageToStdOut("You can monitor progress in file " & ScienceFoldersTB & "\PhoransoPhotometryLog.txt")
            PrintMessageToStdOut(" ")

            ' Populate PhotometryForm global variables from PhotometryVariables 
            PhotometryForm.CommandLineInterpreter_SetGlobalVars(PhotometryVariables)
            ' The variable exists only to fill the argument; its value is not read here.
            Dim LiveMonitoringStatsMemoryAddres As Boolean      ' Ignored variable
            PhotometryForm.CalibrateSolvePhotometryImages(ScienceFoldersTB, PhotometryVariables, LiveMonitoringStatsMemoryAddres, Verbose, ErrorsOnly)
            PrintMessageToStdOut("Photometry command completed")
            Return True
        Catch ex As Exception
            PrintMessageToStdOut("ERROR: " & ex.Message)
            Return False
        End Try
    End Function

    Public Function LoadSettings(ParamsList As Specialized.NameValueCollection) As Boolean
        Try
            ' Get "User Selected Parameters"
            Dim SettingsFile As String
            For Each UserSelection In ParamsList
                Select Case UserSelection
                    Case "-SF", "-SettingsFile"
                        SettingsFile = ParamsList.GetValues(UserSelection)(0)
                End Select
            Next
            ' Write the name of the Settings file in the Phoranso environment variable
            SetEnvVarStr("Phoranso_Latest_SettingsFilePath", SettingsFile)
            My.Forms.PhotoRT.PhoransoSettingsFile = SettingsFile
            My.Forms.PhotoRT.LoadSettingsFromPM()
            PrintMessageToStdOut("Loaded Settingsfile: " & My.Forms.PhotoRT.PhoransoSettingsFile)
            PrintMessageToStdOut(" ")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
