Option Compare Text

Imports System.Text


''' <summary>
''' Manages registration and trial licensing by storing encrypted values under a current-user
''' registry key, building and parsing registration keys that tie an expiry day number to a hardware
''' fingerprint, and showing custom modal dialogs on one shared form. Graphics_Start is the entry
''' point: Graphics_Regular classifies any stored key, and Graphics_TVC runs the trial check when no
''' valid key exists. Validation runs Graphics_LRKSL, then Graphics_DRK, then a comparison with
''' Graphics_HF. The public ErrorMess field carries status between these calls, so each check of it
''' must follow a call that resets it. Every dialog button goes through mButtonHandler, which reuses
''' mForm and FormCloseAction to chain one dialog into the next.
''' </summary>
Public Class SiLP

    ''' <summary>
    ''' Returned by Graphics_HF and Graphics_DHFP when they throw, so a failure gives a fixed
    ''' fingerprint instead of an exception.
    ''' </summary>
    Private ReadOnly STR1 As String = "51434-28997"
    Private ReadOnly STR2 As String = "unregistered copy"
    ''' <summary>
    ''' Returned by Graphics_EHFP when it throws, for example when the input is shorter than 11
    ''' characters.
    ''' </summary>
    Private ReadOnly STR3 As String = "Fb>No-cBJCh"
    ''' <summary>
    ''' Success marker used in ErrorMess, as a Graphics_Regular result and as a button name that
    ''' closes the dialog.
    ''' </summary>
    Private ReadOnly STR4 As String = "OK"
    Private ReadOnly STR5 As String = "Registration Key creation failed"
    Private ReadOnly STR6 As String = "Decode Registration Key failed"
    ''' <summary>
    ''' Registry value name that holds the stored registration key; STR7b is read from the second
    ''' registry location by Graphics_PLRKSL.
    ''' </summary>
    Private ReadOnly STR7 As String = "Location"
    Private ReadOnly STR7b As String = "Access"
    Private ReadOnly STR8 As String = "invalid"
    ''' <summary>
    ''' Registry value name that holds the trial end day number written by Graphics_TD.
    ''' </summary>
    Private ReadOnly STR9 As String = "User"
    Private ReadOnly STR10 As String = "Continue"
    Private ReadOnly STR11 As String = "Not entitled to use current version"
    Private ReadOnly STR12 As String = "System Clock Time is in past"
    Private ReadOnly STR17 As String = "Show Fingerprint"
    Private ReadOnly STR18 As String = "Enter Key"
    Private ReadOnly STR19 As String = "Cancel"
    Private ReadOnly STR20 As String = "New Phoranso Registration Key needed"
    Private ReadOnly STR21 As String = "End"
    Private ReadOnly STR22 As String = "Not entitled to use current version"
    Private ReadOnly STR23 As String = "Your Phoranso license will expire in "
    Private ReadOnly STR24 As String = " day(s)"
    Private ReadOnly STR25 As String = "You can continue using Phoranso after expiration, but you will not be entitled to upgrades or support"
    Private ReadOnly STR26 As String = "For renewing your license, click the 'Buy Now' button"
    Private ReadOnly STR27 As String = "To obtain the Phoranso Fingerprint of your PC, click the 'Show Fingerprint' button"
    Private ReadOnly STR28 As String = "To enter your new Registration Key, click the 'Enter Key' button"
    Private ReadOnly STR29 As String = "To continue working, click the 'Continue' button"
    Private ReadOnly STR30 As String = "Buy Now"
    Private ReadOnly STR31 As String = "Phoranso license expiration warning"
    Private ReadOnly STR32 As String = "Your Phoranso license has expired"
    Private ReadOnly STR33 As String = "You can continue using Phoranso, but you will not be entitled to upgrades or support"
    Private ReadOnly STR34 As String = "Phoranso will shutdown"
    ''' <summary>
    ''' Registry value name for the marker written by Graphics_SLE and compared with 1.137 by
    ''' Graphics_Entitled.
    ''' </summary>
    Private ReadOnly STR35 As String = "Ontology"
    ''' <summary>
    ''' Written by Graphics_SLE for a key that has not expired; as a number it is above 1.137, so
    ''' Graphics_Entitled accepts it.
    ''' </summary>
    Private ReadOnly STR36 As String = "100"
    Private ReadOnly STR37 As String = "expired"
    Private ReadOnly STR38 As String = " days left"
    Private ReadOnly STR39 As String = "Your Phoranso license key does not entitle you to run this new Phoranso version"
    Private ReadOnly STR40 As String = "You will have to either install an older Phoranso version compatible with your license,"
    Private ReadOnly STR41 As String = "or buy a renewal license. Click the 'Buy Now' button for more information."
    Private ReadOnly STR42 As String = "Incompatible Phoranso version"
    Private ReadOnly STR43 As String = "To continue using Phoranso, you will have to purchase a Registration Key. For more information, click the 'Buy Now' button"
    Private ReadOnly STR44 As String = "Your Phoranso trial license has expired"
    Private ReadOnly STR45 As String = "Your Phoranso trial license will expire in "
    Private ReadOnly STR46 As String = "This trial license is fully operational, but will generate photometric reports containing a random selection of your observations."
    Private ReadOnly STR47 As String = "To use Phoranso without this limitation, you will have to purchase a Registration Key. For more information, click the 'Buy Now' button"
    Private ReadOnly STR48 As String = "To continue working in trial mode, click the 'Continue' button"
    Private ReadOnly STR49 As String = "Phoranso trial mode warning"
    Private ReadOnly STR50 As String = "Your Phoranso Fingerprint is "
    Private ReadOnly STR51 As String = "Click 'Copy Fingerprint' to copy your Phoranso Fingerprint to the clipboard"
    Private ReadOnly STR52 As String = "Phoranso Fingerprint"
    Private ReadOnly STR53 As String = "Copy Fingerprint"
    Private ReadOnly STR54 As String = "Enter Phoranso Registration Key"
    Private ReadOnly STR55 As String = "Register Key"
    Private ReadOnly STR56 As String = "Name: "
    Private ReadOnly STR57 As String = "Key: "
    Private ReadOnly STR58 As String = "Your Registration Key has been accepted"
    Private ReadOnly STR59 As String = "Licensed to: "
    Private ReadOnly STR60 As String = "Registration info"
    Private ReadOnly STR61 As String = "Invalid Registration Key. Phoranso will shutdown"
    ''' <summary>
    ''' WMI path and property names used by Graphics_GHDSN to find the serial number of the disk
    ''' holding the system drive.
    ''' </summary>
    Private ReadOnly STR62 As String = "Win32_OperatingSystem=@"
    Private ReadOnly STR63 As String = "SystemDrive"
    Private ReadOnly STR64 As String = "ASSOCIATORS OF {Win32_LogicalDisk.DeviceID=" & Chr(34)
    Private ReadOnly STR65 As String = Chr(34) & "} WHERE AssocClass = Win32_LogicalDiskToPartition"
    Private ReadOnly STR66 As String = "DiskIndex"
    Private ReadOnly STR67 As String = "SELECT * FROM Win32_DiskDrive WHERE Index={0}"
    Private ReadOnly STR68 As String = "SerialNumber"
    Private ReadOnly STR69 As String = "InterfaceType"
    ''' <summary>
    ''' Serial used when no disk matches or WMI fails, so the fingerprint is then the same on every
    ''' such machine.
    ''' </summary>
    Private ReadOnly STR70 As String = "ATA"
    Private ReadOnly STR71 As String = "IDE"
    Private ReadOnly STR72 As String = "SSD"
    Private ReadOnly STR73 As String = "SCSI"
    Private ReadOnly STR74 As String = "NVM"
    Private ReadOnly STR75 As String = "5143428997"
    ''' <summary>
    ''' CreateSubKey needs the path relative to CurrentUser, while Registry.SetValue and GetValue
    ''' need the full hive-prefixed form in STR77.
    ''' </summary>
    Private ReadOnly STR76 As String = "SOFTWARE\Microsoft\XST"
    Private ReadOnly STR77 As String = "HKEY_CURRENT_USER\SOFTWARE\Microsoft\XST"
    Private ReadOnly STR77b As String = "HKEY_CURRENT_USER\SOFTWARE\Microsoft\Assistance"
    ''' <summary>
    ''' ErrorMess value set when a registry read throws; Graphics_RLK and Graphics_Entitled test for
    ''' it.
    ''' </summary>
    Private ReadOnly STR78 As String = "Load failure"
    Private ReadOnly STR79 As String = "Insert index must be a positive, non-zero number"
    Private ReadOnly STR80 As String = "trial will expire in "

    ''' <summary>
    ''' Shared status, reset to STR4 at the start of several calls and overwritten on failure, so it
    ''' is only meaningful right after the call that set it.
    ''' </summary>
    Public ErrorMess As String = ""
    Public FTU As Boolean = False

    ''' <summary>
    ''' Saved by Sim_ENU so EndSimulator can restore the environment variable afterwards.
    ''' </summary>
    Private Old_PhotoRT_Latest_SettingsFilePath As String

    Public Sub New()
    End Sub

    Public Sub RunSimulator()
    End Sub

    Public Sub EndSimulator()
        ' Restores only under a debugger, the same condition the simulation subs are meant for.
        If Not Debugger.IsAttached Then Exit Sub
        Base.SetEnvVarStr("PhotoRT_Latest_SettingsFilePath", Old_PhotoRT_Latest_SettingsFilePath)
    End Sub

#Region "Simulation subs"
    'DEBUGGING SUBS
    Private Sub Sim_ENU(TDL As Integer)
        ' Lets each later step run even if an earlier registry call fails.
        On Error Resume Next
        My.Computer.Registry.CurrentUser.CreateSubKey(STR76)
        ' Writes an empty string straight to the key value, bypassing mEncrypt, so the stored
        ' registration key no longer validates.
        My.Computer.Registry.SetValue(STR77, STR7, "")
        Old_PhotoRT_Latest_SettingsFilePath = Base.GetEnvVarStr("PhotoRT_Latest_SettingsFilePath")
        Base.SetEnvVarStr("PhotoRT_Latest_SettingsFilePath", "")

        ' Sets the trial end to today plus TDL; with TDL = 3, Graphics_TD later reports 3 days
        ' left, and a negative TDL makes it report an expired trial.
        Graphics_SLocation(STR9, Base.JDNow() + TDL)

    End Sub

    Private Sub Sim_EUSOFE()
        My.Computer.Registry.CurrentUser.CreateSubKey(STR76)
        My.Computer.Registry.SetValue(STR77, STR7, "")
    End Sub

    Private Sub Sim_RKEID(XDays As Integer)
        ' Builds a key for this machine's own fingerprint that expires XDays from now, then stores
        ' it as the current key.
        Dim LRK As String = Graphics_BRK(Graphics_HF, Base.JDNow + XDays)
        Graphics_SRKISL(LRK)
    End Sub

    Private Sub Sim_RKEAUU()
        Sim_RKEID(-5)
        ' Graphics_SLocation encrypts "3.0"; Graphics_Entitled reads it back as 3.0, which is not
        ' below 1.137, so the expired key still counts as entitled.
        Graphics_SLocation(STR35, "3.0") 'set software version to 3.0

    End Sub

    Private Sub Sim_RKEAUUTMRV()
        Try
            Sim_RKEID(-5)
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(STR76, True)
            ' Removes the entitlement marker so the expired-key path runs without a stored version
            ' value; a missing key makes regKey Nothing and the Catch ignores it.
            regKey.DeleteValue(STR35)
        Catch ex As System.Exception

        End Try
    End Sub
#End Region


    'this function returns the fingerprint of the user's system
    Public Function Graphics_HF() As String
        ' Hashes the disk serial to a number and formats it as two five-digit groups joined by a
        ' dash, the form the stored key's fingerprint is compared with.
        Try
            Dim Del As String = Graphics_GHDSN()
            ' Math.Abs throws OverflowException for Integer.MinValue, which the Catch turns into
            ' STR1.
            Dim sum As String = Math.Abs(Del.GetHashCode).ToString
            ' Pads to 10 digits, so 1234567 becomes 0001234567; a hash of five digits or fewer is
            ' left unpadded and gives a fingerprint without a dash.
            If sum.Length = 6 Then sum = "0000" & sum
            If sum.Length = 7 Then sum = "000" & sum
            If sum.Length = 8 Then sum = "00" & sum
            If sum.Length = 9 Then sum = "0" & sum
            ' For a 10-digit string, PatternInsert gives 11 characters with the dash at index 5,
            ' for example 00012-34567.
            Return PatternInsert(sum, "-"c, 5).ToString
        Catch ex As Exception
            Return STR1
        End Try
    End Function

    'encrypts a hardware fingerprint
    Private Function Graphics_EHFP(mHFP As String) As String
        ' Shifts the character code at each position by a fixed amount but skips index 5, so the
        ' dash from Graphics_HF survives and Graphics_BRK can split on it.
        Try
            Dim EHP As Char() = mHFP.ToCharArray()
            EHP(0) = Chr(Asc(EHP(0)) + 17)
            EHP(1) = Chr(Asc(EHP(1)) + 49)
            EHP(2) = Chr(Asc(EHP(2)) + 10)
            EHP(3) = Chr(Asc(EHP(3)) + 27)
            EHP(4) = Chr(Asc(EHP(4)) + 59)
            EHP(6) = Chr(Asc(EHP(6)) + 49)
            EHP(7) = Chr(Asc(EHP(7)) + 10)
            EHP(8) = Chr(Asc(EHP(8)) + 17)
            EHP(9) = Chr(Asc(EHP(9)) + 10)
            EHP(10) = Chr(Asc(EHP(10)) + 49)
            Return New String(EHP)
        Catch ex As Exception
            Return STR3
        End Try
    End Function

    ''' <summary>
    ''' Subtracts the same amounts at the same positions as Graphics_EHFP, so it reverses that
    ''' encoding exactly.
    ''' </summary>
    Private Function Graphics_DHFP(EHP As String) As String
        Try
            Dim DHP As Char() = EHP.ToCharArray()
            DHP(0) = Chr(Asc(DHP(0)) - 17)
            DHP(1) = Chr(Asc(DHP(1)) - 49)
            DHP(2) = Chr(Asc(DHP(2)) - 10)
            DHP(3) = Chr(Asc(DHP(3)) - 27)
            DHP(4) = Chr(Asc(DHP(4)) - 59)
            DHP(6) = Chr(Asc(DHP(6)) - 49)
            DHP(7) = Chr(Asc(DHP(7)) - 10)
            DHP(8) = Chr(Asc(DHP(8)) - 17)
            DHP(9) = Chr(Asc(DHP(9)) - 10)
            DHP(10) = Chr(Asc(DHP(10)) - 49)
            Return New String(DHP)
        Catch ex As Exception
            Return STR1
        End Try
    End Function

    'creates a registration key valid until mLEJD
    'mHWFP contains the unique Phoranso fingerprint of this PC
    Function Graphics_BRK(mHWFP As String, mLEJD As Double) As String
        ' Builds a key laid out as c0-c1-F0-c2-c3-F1-c4, where c0 to c4 are 5-character chunks of
        ' the encrypted expiry text plus one random digit, and F0 and F1 are the two encoded
        ' fingerprint halves.
        Try
            ErrorMess = STR4

            ' Rounds to a whole day number before encrypting, so the text before the dot is an
            ' integer.
            mLEJD = Math.Round(mLEJD, 0)

            ' The random suffix after the dot makes keys for the same machine and day differ from
            ' one another.
            Dim E_HF As String = mEncrypt(mLEJD.ToString() + "." + RandomNbrBetweenLowerAndUpperBound(0, 999).ToString())
            Dim E_HFP As String = Graphics_EHFP((mHWFP))
            'e_hfp will contain possibly 11 characters, which would make it difficult to
            'insert it into e_hf.
            'reduce the 11 characters to 10 characters 
            Dim strings1 As String() = E_HFP.Split("-"c)
            'insert 1 random digit after e_hf (we add a little stronger encryption to e_hf)
            Dim rc As Integer = RandomNbrBetweenLowerAndUpperBound(0, 9)
            ' Reading inserts(4) needs at least 21 characters; Graphics_DRK rebuilds 24
            ' characters, so a key only decodes correctly when mEncrypt returns exactly 24
            ' characters, leaving the random digit as the 25th.
            Dim inserts As String() = SplitStringEveryXChars(E_HF + rc.ToString(), 5).ToArray
            ' Any failure above, such as too few chunks, falls to the Catch, which returns an
            ' empty key and sets ErrorMess to STR5.
            Return inserts(0) + "-" + inserts(1) + "-" + strings1(0) + "-" + inserts(2) + "-" + inserts(3) + "-" + strings1(1) + "-" + inserts(4)
        Catch ex As Exception
            ErrorMess = STR5
            Return ""
        End Try
    End Function

    'decrypts a registration key
    'returns LEJD and DHFP
    Private Sub Graphics_DRK(ERK As String, ByRef DHFP As String, ByRef LEJD As Double)
        Try
            ' Reads 5-character fields starting every 6 characters, so the dashes at positions 6,
            ' 12, 18, 24, 30 and 36 are skipped.
            Dim strings As String() = New String(7) {}
            'extract 7 strings and make sure the 7th string contains only first 4 chars
            strings(0) = Mid(ERK, 1, 5)
            strings(1) = Mid(ERK, 7, 5)
            strings(2) = Mid(ERK, 13, 5)
            strings(3) = Mid(ERK, 19, 5)
            strings(4) = Mid(ERK, 25, 5)
            strings(5) = Mid(ERK, 31, 5)
            strings(6) = Mid(ERK, 37, 5)
            ' Keeping 4 characters drops the random digit that Graphics_BRK appended.
            strings(6) = Mid(strings(6), 1, 4)
            'merge strings for decrypting m_ehf
            Dim m_ehf As String = strings(0) & strings(1) & strings(3) & strings(4) & strings(6)
            m_ehf = mDecrypt(m_ehf)
            ' On any exception ErrorMess becomes STR6, and the ByRef outputs may already be partly
            ' overwritten.
            LEJD = Trunc(m_ehf)
            'merge strings(2) and strings(5) for decrypting m_ehfp
            Dim m_ehfp As String = strings(2) & "-" & strings(5)
            ' Graphics_DHFP returns the fingerprint in the dashed form Graphics_HF produces, so
            ' callers can compare the two directly.
            DHFP = Graphics_DHFP(m_ehfp)
            ' Set only after every step succeeds; callers use it to detect a key in the wrong
            ' format.
            ErrorMess = STR4
        Catch ex As Exception
            ErrorMess = STR6
        End Try
    End Sub

    'stores a registration key in the registry
    Private Sub Graphics_SRKISL(mRegKey As String)
        Graphics_SLocation(STR7, mRegKey) '"Location"
    End Sub

    'retrieves the registration key from the registry
    Private Function Graphics_LRKSL() As String
        Return Graphics_LLocation(STR7) '"Location"
    End Function

    Private Function Graphics_PLRKSL() As String
        ' Graphics_PLLocation returns the text of a Boolean test, and IPI converts it back.
        Return Graphics_PLLocation(STR7b)
    End Function

    'checks if there is a registration key in place and if so it is valid 
    Private Function Graphics_RLK(Optional ByRef DEJD As Double = -1, Optional ByRef DFP As String = "invalid") As Integer
        ' Returns 0 for a valid key and -1 otherwise, checking in turn that the registry is
        ' readable, the key decodes, its fingerprint matches this machine and the day number gives
        ' a date; expiry is not checked here, so callers compare DEJD with JDNow themselves.
        Try
            Dim mReadKey As String = Graphics_LRKSL()
            If ErrorMess <> STR4 Then
                Return -1
            End If
            Graphics_DRK(mReadKey, DFP, DEJD)
            If ErrorMess <> STR4 Then
                Return -1 'Reg Key not in right format
            End If
            Dim HSFP As String = Graphics_HF()
            ' With Option Compare Text this comparison ignores case.
            If HSFP <> (DFP) Then
                Return -1 'nope, bad key
            End If
            ' Rejects a day number that DateFromJD cannot turn into a valid date.
            If IsDate(DateFromJD(DEJD)) = False Then
                Return -1 'invalid expiration date
            End If
            Return 0 'Reg key valid
        Catch ex As Exception
            Return -1
        End Try
    End Function

    'returns expiration date of valid Registration Key
    Private Sub Graphics_RKED(ByRef YY As Integer, ByRef MM As Integer, ByRef DD As Integer)
        ' A result of zero for all three means there is no valid key or the key has expired;
        ' callers test YY = 0.
        YY = 0
        MM = 0
        DD = 0
        Dim DEJD As Double
        Try
            Dim CD As Integer = Graphics_RLK(DEJD)
            If CD = -1 Then Exit Sub 'no valid Registration Key found
            ' An expired key also leaves zeros, which Graphics_Info and Graphics_Text show as
            ' "expired".
            If DEJD < JDNow() Then Exit Sub 'expired

            Dim ED As Date = DateFromJD(DEJD)
            YY = ED.Year
            MM = ED.Month
            DD = ED.Day
        Catch ex As Exception
            YY = 0
            MM = 0
            DD = 0
        End Try
    End Sub

    'returns Hardware Fingerprint of Valid Reg Key
    Private Function Graphics_RHW() As String
        Dim DEJD As Double
        Try
            Dim DFP As String = ""
            Dim CD As Integer = Graphics_RLK(DEJD, DFP)

            ' Returns the "invalid" text instead of the decoded fingerprint whenever Graphics_RLK
            ' rejects the key.
            If CD = -1 Then Return STR8
            Return DFP
        Catch ex As Exception
            Return STR8
        End Try
    End Function

    'returns days left of trial
    Private Sub Graphics_TD(ByRef TM As Integer, ByRef DL As Integer)
        ' Sets TM = 1 when the trial state can be read, and DL to the days left or -1 when past;
        ' TM = 0 only on an exception, with DL unchanged.
        Try
            Dim LD As String = Graphics_LLocation(STR9)
            If LD = "" Then
                ' On the first run no end date is stored, so a 10-day trial starts now.
                Graphics_SLocation(STR9, JDNow() + 10)
                TM = 1
                DL = 10
            Else
                ' Converts the decrypted text to Double implicitly; non-numeric text throws and
                ' ends in TM = 0.
                Dim ULD As Double = LD
                If ULD - JDNow() < 0 Then
                    TM = 1
                    DL = -1
                Else
                    TM = 1
                    ' CInt rounds to the nearest whole number, so 2.6 days left becomes 3, while
                    ' anything below 0.5 becomes 0, which Graphics_TVC treats as expired.
                    DL = CInt(ULD - JDNow)
                End If
            End If
        Catch ex As Exception
            TM = 0
        End Try
    End Sub

    'verifies a registration key and stores it if valid
    Private Function Graphics_RCASK(ByRef mName As String, ByRef mKey As String) As Boolean
        ' Uses the same decode and fingerprint check as Graphics_RLK but with no date check, then
        ' stores the key exactly as typed; mName is neither checked nor stored.
        Try
            ErrorMess = STR4
            Dim DFP As String = ""
            Dim DEJD As Double
            Graphics_DRK(mKey, DFP, DEJD)
            If ErrorMess <> STR4 Then
                Return False
            End If
            Dim HSFP As String = Graphics_HF()
            If HSFP <> (DFP) Then
                Return False
            End If
            Graphics_SRKISL((mKey))
            ' Graphics_SLocation swallows its own errors and leaves ErrorMess alone, so this is
            ' True whenever the fingerprint matched.
            Return ErrorMess = STR4
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' STR4 means the key path handled everything; STR11 or STR12 ends the process; STR10 or any
    ''' other result falls through to the trial check.
    ''' </summary>
    Public Sub Graphics_Start()
        Try
            Graphics_Base()
            Dim GE As String = Graphics_Regular()
            If GE = STR11 OrElse GE = STR12 Then

                End
            ElseIf GE = STR10 Then

            ElseIf GE = STR4 Then
                Exit Sub
            End If
            Graphics_TVC()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Graphics_Base()
        ' Once FTU is set, the validation call below is skipped.
        If FTU Then Exit Sub
        Dim DEJD As Double = -1
        Dim DFP As String = "invalid"
        ' Runs validation only for its effect on ErrorMess; the result is not used afterwards.
        Dim CD As String = Graphics_RLK(DEJD, DFP)
        If ErrorMess = STR4 Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Sorts a valid key by d, the difference Jd(YY, MM, DD) - JDNow(): d &lt;= 0 counts as
    ''' expired, 0 &lt; d &lt;= 20 as the grace period, d &gt; 600 as a clock set in the past, and
    ''' anything else as fine; for example, d = 15 shows the grace warning with 15 days.
    ''' </summary>
    Private Function Graphics_Regular() As String
        Try
            Dim DEJD As Double = -1
            Dim DFP As String = "invalid"
            Dim CD As Integer = Graphics_RLK(DEJD, DFP)
            If CD = 0 Then 'reg key ok
                FTU = False
                Dim YY, MM, DD As Integer
                ' For an expired key this leaves YY, MM and DD at 0, so the comparisons below use
                ' Jd(0, 0, 0).
                Graphics_RKED(YY, MM, DD) 'electronically retrieved expiration date
                Dim RKExpired As Boolean = (Jd(YY, MM, DD) <= JDNow())   'reg key expired
                Dim RKInGrace As Boolean = (Not RKExpired) AndAlso (Jd(YY, MM, DD) <= JDNow() + 20) 'reg key in grace period
                ' Graphics_Entitled may show the incompatible-version dialog, whose End close
                ' action terminates the application when it closes.
                If RKExpired = True AndAlso (Graphics_Entitled() = False) Then
                    If ErrorMess = STR78 Then
                    End If
                End If
                If RKInGrace = True Then            'reg key in grace period
                    ' Records the key state in the registry marker before the dialog opens.
                    Graphics_SLE(False)
                    Dim RKDL As Integer = (Jd(YY, MM, DD) - JDNow())
                    ' This dialog's close action is Continue, so closing it leaves the application
                    ' running.
                    ShowMyDialogBox(STR31, New String() {STR23 + RKDL.ToString + STR24, STR25, STR26, STR27, STR28, STR29}, New String() {STR30, STR17, STR18, STR10}, MessageBoxIcon.Exclamation, STR10)
                    Return STR4
                ElseIf RKExpired = True Then
                    Graphics_SLE(True)
                    ShowMyDialogBox(STR31, New String() {STR32, STR33, STR26, STR27, STR28, STR29}, New String() {STR30, STR17, STR18, STR10}, MessageBoxIcon.Exclamation, STR10)
                    Return STR4
                Else
                    If (Jd(YY, MM, DD) - JDNow()) > 600 Then
                        MsgBox(STR34, MsgBoxStyle.Exclamation, STR12)
                        ' Graphics_Start ends the process when it sees STR12.
                        Return STR12
                    Else
                        Graphics_SLE(False)
                        Return STR4
                    End If
                End If
            Else                                'no reg key or key invalid
                Return STR10
            End If
        Catch ex As Exception

        End Try
    End Function

    'get info on valid reg key
    Public Sub Graphics_Info(ByRef RKS As String, ByRef HP As String, ByRef ED As String)
        ' Fills three display strings: for a valid key, the formatted expiry date, the decoded
        ' fingerprint and the raw stored key; otherwise "expired", a trial countdown or "invalid".
        Dim DL As Integer
        Dim YY As Integer
        Dim MM As Integer
        Dim DD As Integer
        Dim DEJD As Double
        Dim DFP As String
        Dim dfp1 As String
        Try
            DL = Graphics_RLK(DEJD, DFP)
            dfp1 = Graphics_LRKSL()
            If DL = 0 Then
                Graphics_RKED(YY, MM, DD)
                ' YY = 0 here means the key validated but Graphics_RKED found it expired.
                If YY = 0 Then
                    ED = STR37 '"expired"
                    If DFP <> "" Then
                        HP = DFP
                    Else
                        HP = STR8 '"invalid"
                    End If
                    RKS = STR8 '"invalid"
                Else
                    ED = YY.ToString & " " & MMtoMonthStr(MM) & " " & DD.ToString
                    HP = DFP
                    RKS = dfp1
                End If
            Else
                Dim trial As Integer
                Dim trialdl As Integer
                Graphics_TD(trial, trialdl)
                If trial > 0 Then
                    ' A trial with no days left falls through to the all-"invalid" result below.
                    If trialdl > 0 Then
                        ED = STR80 + trialdl.ToString + STR24
                        HP = STR8 '"invalid"
                        RKS = STR8 '"invalid"
                        Exit Sub
                    End If
                End If
                ED = STR8
                HP = STR8
                RKS = STR8
            End If
        Catch ex As Exception
            ED = STR37
            HP = STR8
            RKS = STR8
        End Try
    End Sub

    ''' <summary>
    ''' Writes 1.137 when HE is True and STR36 otherwise; Graphics_Entitled only rejects values
    ''' below 1.137, so both pass its check.
    ''' </summary>
    Private Sub Graphics_SLE(HE As Boolean)
        Try
            PhotoRT.LE = HE
            If HE = True Then
                Graphics_SLocation(STR35, (1.137).ToString())
            Else
                Graphics_SLocation(STR35, STR36)
            End If
        Catch ex As Exception

        End Try
    End Sub

    'Retrieves a string for about dialog and trial label to display either registration info or trial time left
    Public Function Graphics_Text() As String
        ' Returns "N days left", "expired" or "unregistered copy"; on an exception the function
        ' returns Nothing.
        Try
            Dim DEJD As Double = -1
            Dim DFP As String = "invalid"
            Dim CD As Integer = Graphics_RLK(DEJD, DFP)
            If CD = 0 Then 'reg key ok
                Dim YY, MM, DD As Integer
                Graphics_RKED(YY, MM, DD) 'electronically retrieved expiration date
                If YY = 0 Then
                    Return STR37 '"expired"
                Else
                    Dim ddd As Double = Jd(YY, MM, DD) - JDNow()
                    ' Rounds the absolute difference, so 12.4 days gives "12 days left".
                    Return CInt(Math.Abs(ddd)).ToString + STR38 '" days left"
                End If
            Else
                Return STR2 '"unregistered copy"
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' An empty marker counts as entitled unless the registry read itself failed; a stored value
    ''' below 1.137, for example "1.0", shows a blocking dialog that ends the application on close
    ''' and returns False.
    ''' </summary>
    Private Function Graphics_Entitled() As Boolean
        Try
            Dim Eq As String = Graphics_LLocation(STR35)
            If String.IsNullOrEmpty(Eq) Then
                If ErrorMess = STR78 Then
                    Return False
                Else
                    Return True
                End If
            End If
            ' Converts the text to Double implicitly; text that is not a number throws and returns
            ' False.
            Dim Crv As Double = Eq
            If 1.137 > Crv Then
                ShowMyDialogBox(STR42, New String() {STR39, STR40, STR41, STR27, STR28}, New String() {STR30, STR17, STR18}, MessageBoxIcon.Hand, STR21)
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    'trial version check (TVC)
    Private Sub Graphics_TVC()
        ' Does nothing unless Graphics_TD could read the trial state.
        Dim TM, DL As Integer
        Try
            Graphics_TD(TM, DL) 'days left of trial
            If TM > 0 Then
                If DL <= 0 Then
                    ' The expired-trial dialog has a Cancel button and an End close action, so
                    ' every way out either ends the application or opens another dialog.
                    ShowMyDialogBox(STR44, New String() {STR43, STR27, STR28}, New String() {STR30, STR17, STR18, STR19}, MessageBoxIcon.Hand, STR21)
                Else
                    ' Sets the TM flag before the trial warning is shown.
                    PhotoRT.TM = True
                    ShowMyDialogBox(STR49, New String() {STR45 + DL.ToString + STR24, STR46, STR47, STR27, STR28, STR48}, New String() {STR30, STR17, STR18, STR10}, MessageBoxIcon.Exclamation, STR10)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on the button's Name, which the dialog builders set equal to its caption.
    ''' </summary>
    Private Sub mButtonHandler(sender As Button, e As EventArgs)
        Try
            Select Case sender.Name
                Case STR17 '"Show Fingerprint"
                    Dim TMP1 As String = FormCloseAction
                    ' Switches to Continue before disposing, so any closing event raised while the
                    ' form is replaced does not end the application; the saved action is passed to
                    ' the next dialog.
                    FormCloseAction = STR10
                    mForm.Dispose()
                    ' A disposed form cannot be shown again, so a new one is assigned; because
                    ' mForm is WithEvents, the FormClosing handler is reattached to it.
                    mForm = New Form
                    ShowMyDialogBox(STR52, New String() {STR50 + Graphics_HF(), STR51}, New String() {STR53}, MessageBoxIcon.Information, TMP1)
                Case STR18 '"Enter Key"
                    Dim TMP1 As String = FormCloseAction
                    FormCloseAction = STR10
                    mForm.Dispose()
                    mForm = New Form
                    ShowMyInputBox(STR54, New String() {STR56, STR57}, New String() {STR55}, TMP1)
                Case STR30 '"Buy Now"
                    Process.Start("https://www.vendor-shop.example/Phoranso/#purchase")
                    mForm.Close()
                Case STR19 '"Cancel"
                    'End Application
                    End
                Case STR10, STR4                            'Retry button pressed
                    ' Closing runs mForm_Close, where the dialog's close action decides whether
                    ' the application ends.
                    mForm.Close()
                Case STR53 '"Copy Fingerprint"                           'Copy Fingerprint to clipboard
                    My.Computer.Clipboard.SetText(Graphics_HF())
                    mForm.Close()
                Case STR55 '"Register Key"
                    ' Reads the text boxes by the names ShowMyInputBox gave them, which are the
                    ' label texts.
                    Dim mName As String = RetrieveInputFieldValue(STR56)
                    Dim mKey As String = RetrieveInputFieldValue(STR57)
                    Dim RS As Boolean = Graphics_RCASK(mName, mKey)
                    If RS = True Then
                        mForm.Dispose()
                        mForm = New Form
                        PhotoRT.TM = False
                        PhotoRT.UpdatePhoransoTitle()
                        ShowMyDialogBox(STR60, New String() {STR58, STR59 + mName}, New String() {STR4}, MessageBoxIcon.Information, STR10)
                    Else
                        mForm.Dispose()
                        mForm = New Form
                        ' The failure dialog's close action is End, so pressing OK ends the
                        ' application.
                        ShowMyDialogBox(STR60, New String() {STR61}, New String() {STR4}, MessageBoxIcon.Error, STR21)
                    End If
            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Ends the application at once when the dialog was opened with the End close action; every
    ''' other action lets the form close.
    ''' </summary>
    Private Sub mForm_Close(sender As Object, e As FormClosingEventArgs) Handles mForm.FormClosing
        If FormCloseAction = STR21 Then '"End"
            'End Application
            End
        Else
            e.Cancel = False
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when no control has that name.
    ''' </summary>
    Private Function RetrieveInputFieldValue(FieldName As String) As String
        For Each cntrl As Control In mForm.Controls
            If cntrl.Name = FieldName Then
                Return cntrl.Text
            End If
        Next
    End Function

    ''' <summary>
    ''' Set by each dialog builder and read when the form closes.
    ''' </summary>
    Private FormCloseAction As String

    ''' <summary>
    ''' The single form shared by every dialog; controls are added to it each time a dialog is
    ''' built.
    ''' </summary>
    Private WithEvents mForm As New Form

    ''' <summary>
    ''' Sizes a label to the joined message, sets a minimum width from the button count (SX(550) for
    ''' four or more, SX(450) for three, SX(350) for fewer) and spaces the buttons evenly along the
    ''' bottom.
    ''' </summary>
    Public Sub ShowMyDialogBox(Caption As String, Mess As String(), Buttons As String(), mIcon As MessageBoxIcon, CloseAction As String)
        Try
            Dim tw As New Label


            'get text label
            tw.Text = Join(Mess, vbCrLf + vbCrLf)
            tw.Left = SX(50)
            tw.Top = SY(10)

            Dim maxwidth As Integer

            Dim size As New Size
            size = TextRenderer.MeasureText(tw.Text, tw.Font)
            size.Width = (size.Width + SX(50))
            tw.Width = size.Width
            tw.Height = size.Height
            'adjust window width size
            maxwidth = SX(550)
            If (Buttons.Count < 4) Then
                maxwidth = SX(450)
            End If
            If (Buttons.Count < 3) Then
                maxwidth = SX(350)
            End If
            mForm.Width = Max(tw.Width + SX(50), maxwidth)
            ' Allows two font heights per message paragraph, matching the blank line Join inserts
            ' between paragraphs.
            mForm.Height = Max(((tw.Font.Height * 2) * Mess.Count) + SY(90), SY(150))
            mForm.Text = Caption
            mForm.FormBorderStyle = FormBorderStyle.FixedDialog
            mForm.StartPosition = FormStartPosition.CenterScreen
            mForm.MinimizeBox = False
            mForm.MaximizeBox = False
            FormCloseAction = CloseAction

            Dim mPB1 As New System.Windows.Forms.PictureBox
            mPB1.Left = SX(10)
            mPB1.Top = SY(10)
            ' MessageBoxIcon.Exclamation and Hand share their values with Warning and Error, so
            ' callers passing them get those icons.
            Select Case mIcon
                Case MessageBoxIcon.Error
                    mPB1.Image = SystemIcons.Error.ToBitmap()
                Case MessageBoxIcon.Warning
                    mPB1.Image = SystemIcons.Warning.ToBitmap()
                Case MessageBoxIcon.Information
                    mPB1.Image = SystemIcons.Information.ToBitmap()
            End Select

            For subcntrl As Short = 0 To Buttons.Count() - 1
                Dim mbs As New Button
                mbs.Text = Buttons(subcntrl)
                mbs.Name = Buttons(subcntrl)
                mbs.Width = SX(100)
                ' Button i is centred at (i + 1) * width / (n + 1); with a width of 500 and 4
                ' buttons the centres are at 100, 200, 300 and 400, each shifted left by half a
                ' button width.
                mbs.Location = New Point((subcntrl + 1) * (mForm.Width / (Buttons.Count() + 1)) - (mbs.Width / 2), mForm.Height - SY(70))
                mForm.Controls.Add(mbs)
                AddHandler mbs.Click, AddressOf mButtonHandler
            Next

            mForm.Controls.Add(tw)
            mForm.Controls.Add(mPB1)

            ' Blocks until the form closes; button handlers can open further dialogs while this
            ' call is still waiting.
            mForm.ShowDialog()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub EraseForm()
        mForm.Controls.Clear()
    End Sub

    ''' <summary>
    ''' Builds one label and one text box per entry in Inputs, each text box named after its label
    ''' text so RetrieveInputFieldValue can find it, with the text boxes placed to the right of the
    ''' widest label.
    ''' </summary>
    Private Sub ShowMyInputBox(Caption As String, ByRef Inputs As String(), Buttons As String(), CloseAction As String)
        Dim s As Size
        Dim maxwidth As Long
        Dim maxheight As Integer
        Try
            s = New Size
            maxwidth = -1
            For subcntrl As Short = 0 To Inputs.Count - 1
                Dim tw As New Label
                tw.Text = Inputs(subcntrl)
                s = TextRenderer.MeasureText(Inputs(subcntrl), tw.Font)
                tw.Width = s.Width
                maxheight = s.Height
                maxwidth = Max(maxwidth, tw.Width)
                ' Rows are spaced two text heights apart, using the height measured for the
                ' current label.
                tw.Location = New Point(SX(10), SY(-10) + (maxheight * 2 * (subcntrl + 1)))
                mForm.Controls.Add(tw)
            Next

            For subcntrl As Short = 0 To Inputs.Count - 1
                Dim tw As New TextBox
                tw.Width = SX(320)
                tw.Location = New Point(maxwidth + SX(10), SY(-10) + (maxheight * 2 * (subcntrl + 1)))
                tw.Name = Inputs(subcntrl)
                mForm.Controls.Add(tw)
            Next

            mForm.Width = Max(maxwidth + SX(80), SX(420))
            mForm.Height = Max(maxheight * Inputs.Count + SY(90), SY(150))
            mForm.Text = Caption
            mForm.FormBorderStyle = FormBorderStyle.FixedDialog
            mForm.StartPosition = FormStartPosition.CenterScreen
            mForm.MinimizeBox = False
            mForm.MaximizeBox = False
            FormCloseAction = CloseAction
            'put buttons at the button of the Form
            For subcntrl1 As Short = 0 To Buttons.Count() - 1
                Dim mbs As New Button
                mbs.Text = Buttons(subcntrl1)
                mbs.Name = Buttons(subcntrl1)
                mbs.Width = SX(100)
                mbs.Location = New Point((subcntrl1 + 1) * (mForm.Width / (Buttons.Count() + 1)) - (mbs.Width / 2), mForm.Height - SY(70))
                mForm.Controls.Add(mbs)
                AddHandler mbs.Click, AddressOf mButtonHandler
            Next

            mForm.ShowDialog()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads SystemDrive from the Win32_OperatingSystem singleton, finds the partition linked to
    ''' that logical disk, takes its DiskIndex and returns the trimmed serial of a Win32_DiskDrive
    ''' with that index whose InterfaceType contains one of the listed substrings, ignoring case.
    ''' </summary>
    Private Function Graphics_GHDSN() As String
        Try
            Dim mob As New System.Management.ManagementObject(STR62)
            Dim mv As String = mob(STR63)
            Dim SSS As String
            SSS = STR64

            Dim TAS1 As String
            TAS1 = STR65

            ' For a system drive of C: this builds ASSOCIATORS OF
            ' {Win32_LogicalDisk.DeviceID="C:"} WHERE AssocClass = Win32_LogicalDiskToPartition.
            mv = SSS & mv & TAS1
            Dim wmis As New System.Management.RelatedObjectQuery(mv)
            Dim moc As New System.Management.ManagementObjectSearcher(wmis)
            Dim di As UInteger = 0
            For Each mo As System.Management.ManagementBaseObject In moc.Get()
                ' When several partitions are returned, the last one's DiskIndex is kept.
                di = mo(STR66)
            Next mo

            Dim query As New System.Management.SelectQuery(String.Format(STR67, di))
            Dim s As String = ""
            Dim searcher As New System.Management.ManagementObjectSearcher(query)
            For Each queryObj As System.Management.ManagementBaseObject In searcher.Get()
                s = queryObj(STR68)
                Dim inttyp As String = queryObj(STR69)
                If InStr(inttyp, STR70, vbTextCompare) <> 0 OrElse
                   InStr(inttyp, STR71, vbTextCompare) <> 0 OrElse
                   InStr(inttyp, STR72, vbTextCompare) <> 0 OrElse
                   InStr(inttyp, STR73, vbTextCompare) <> 0 OrElse
                   InStr(inttyp, STR74, vbTextCompare) <> 0 Then
                    ' A serial of Nothing makes Trim throw, and the Catch then returns STR75.
                    Return s.Trim
                End If
            Next queryObj
            Return STR75
        Catch ex As Exception
            Return STR75
        End Try
    End Function

    ''' <summary>
    ''' Values are always encrypted by mEncrypt before storage; errors are swallowed and ErrorMess
    ''' is left unchanged.
    ''' </summary>
    Public Sub Graphics_SLocation(RK As String, mValue As String)
        Try
            My.Computer.Registry.CurrentUser.CreateSubKey(STR76)
            My.Computer.Registry.SetValue(STR77, (RK), mEncrypt(mValue))
        Catch ex As Exception

        End Try
    End Sub

    Public Function Graphics_LLocation(RK As String) As String
        Try
            ErrorMess = STR4
            ' A missing value gives the default 0, which becomes the text "0" before decryption,
            ' while a missing key gives Nothing.
            Dim tp1 As String = My.Computer.Registry.GetValue(STR77, (RK), 0)
            Return mDecrypt(tp1)
        Catch ex As Exception
            ErrorMess = STR78
            Return ""
        End Try
    End Function

    Public Function Graphics_PLLocation(RK As String) As String
        Try
            ErrorMess = STR4
            ' The Boolean result of the comparison is returned as the text "True" or "False".
            Return (My.Computer.Registry.GetValue(STR77b, (RK), 0) <> "")
        Catch ex As Exception
            ErrorMess = STR78
            Return ""
        End Try
    End Function

    'divides valueToSplit into separate group of characters
    'args
    '   valueToSplit: the string to be splited
    '   insertedChar: the character to be inserted
    '   InsertEveryNPositions: 
    ' E.g.: value="ABCDEFGHIJKLM", insertedChar="=", InsertEveryNPositions=2
    ' result: "AB=CD=EF=GH=IJ=KL=M"
    Private Function PatternInsert(sourceValue As String, insertedChar As Char, ByVal InsertEveryNPositions As Integer) As StringBuilder
        ' Used here on a 10-digit string with 5, giving "00012-34567"; the strict > in the loop
        ' means no trailing separator when the length is an exact multiple.
        If InsertEveryNPositions <= 0 Then
            Throw New ArgumentException(STR79)
        End If
        Dim sb As New StringBuilder
        While sourceValue.Length > InsertEveryNPositions
            sb.Append(sourceValue.Take(InsertEveryNPositions).ToArray())
            sb.Append(insertedChar)
            sourceValue = sourceValue.Remove(0, InsertEveryNPositions)
        End While
        sb.Append(sourceValue)
        Return sb
    End Function

    Private Function SplitStringEveryXChars(s As String, X As Integer) As IEnumerable(Of String)
        ' Makes Ceiling(length / X) chunks, with only the last one allowed to be shorter; 25
        ' characters with X = 5 give five chunks of 5, and 23 characters give four of 5 and one of
        ' 3.
        Return Enumerable.Range(0, Math.Ceiling(s.Length / X)).Select(Function(i) s.Substring(i * X, If(s.Length - (i * X) >= X, X, Math.Abs(s.Length - (i * X)))))
    End Function

    Function IPI() As Boolean
        ' Converts the "True" or "False" text from Graphics_PLLocation back to a Boolean.
        Return Graphics_PLRKSL()
    End Function

End Class
