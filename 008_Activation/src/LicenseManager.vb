''' <summary>
''' Decides whether the host product runs under a license, runs in evaluation, or does not run,
''' using a license file of bracketed entries and a configuration source read through LicenseApi.
''' CheckLicense drives the flow: it validates the configuration, loads the license fields, reads
''' the license file into the date list, checks each stored date with IsDateValid, writes a new date
''' entry, then shows ActivationForm and maps the outcome to a LicenseKind through LicenseApi.kt.
''' Most state lives in members reached through LicenseApi rather than in this object. The property
''' setters, SetLicenseFolder and the constructor's defaults therefore have to run before
''' CheckLicense. The form-touching methods need _activationForm, which CheckLicense closes and
''' releases before it returns.
''' </summary>
Public Class LicenseManager
    Dim _evaluationDays As Short
    Dim _usageCount As Short
    ''' <summary>
    ''' Set True by an EVALUATIONPERIOD entry and cleared by an ALWAYSRUN entry; ReadLicenseFile
    ''' copies the final value to LicenseApi.jq.
    ''' </summary>
    Dim _evaluationLimited As Boolean
    ''' <summary>
    ''' One-based list of date strings taken from [DATE] entries; index 0 stays unused because each
    ''' entry is stored at _dateCount after the count is incremented.
    ''' </summary>
    Dim _dates() As String
    ''' <summary>
    ''' Number of filled slots in _dates, capped at 25000 by ReadLicenseFile; the readers only
    ''' append, so RefreshLicenseData resets it.
    ''' </summary>
    Dim _dateCount As Short
    ''' <summary>
    ''' True when the file holds [ORIGINAL]=[YES] or a perpetual evaluation period; CheckLicense
    ''' then skips the date checks and the dialog.
    ''' </summary>
    Dim _isOriginal As Boolean
    ''' <summary>
    ''' Filled by the first PRODUCTNAME entry or the first ShowMessage call, whichever comes first,
    ''' and kept once set.
    ''' </summary>
    Dim _alertProductName As String
    Dim _owner As String
    ''' <summary>
    ''' Holds the first message given to SetStatusMessage; CheckLicense re-applies it before each
    ''' dialog pass.
    ''' </summary>
    Dim _statusMessage As String
    Public _statusText As String
    Dim _licenseFilePath As String
    Dim _licenseType As String
    Dim _edition As String
    Dim _buildNumber As String
    Dim _registrationKey As String
    Dim _supportInfo As String
    Dim _activationDialog As ActivationForm2
    Dim _activationForm As ActivationForm
    Dim _companyName As String
    Dim _productName As String
    Dim _productVersion As String
    Dim _channel As String
    Dim _distributor As String
    Dim _referenceId As String
    Dim _expiryDate As String
    Dim _validFrom As String
    Dim _validUntilLabel As String
    Dim _validFromLabel As String
    Dim _supportPhone As String
    Dim _supportEmail As String

    Public Event Changed As ChangedHandler

    ''' <summary>
    ''' CheckLicense reads pZ9NY.Enabled to decide whether to run configuration validation, so
    ''' calling this with False before CheckLicense skips that step.
    ''' </summary>
    Public Sub SetControlsVisible(ByVal visible As Boolean)
        _activationForm.pZ9NY.Enabled = visible
        _activationForm.pZ9NY.Visible = visible
        _activationForm.rDtLU.Visible = visible
    End Sub

    ''' <summary>
    ''' Builds a date entry and hands it to LicenseApi.kn with the PUT verb and the license file
    ''' path. It returns True when no error is raised; otherwise it shows the error text under
    ''' RIlFtZ with the "WF" suffix and returns False.
    ''' </summary>
    Private Function WriteDateEntry() As Boolean
        On Error GoTo ErrorHandler

        Dim nowDate As String
        ' Each part is padded by prefixing "0" and keeping the right two characters: month 3 gives
        ' "03" and month 11 gives "11". The result has the shape "[DATE]=[MM/dd/yyyy HH:mm:ss]",
        ' the prefix both file readers look for.
        nowDate = "[DATE]=[" & _
            Right("0" & DatePart(DateInterval.Month, Now), 2) & "/" & _
            Right("0" & DatePart(DateInterval.Day, Now), 2) & "/" & _
            DatePart(DateInterval.Year, Now) & " " & _
            Right("0" & DatePart(DateInterval.Hour, Now), 2) & ":" & _
            Right("0" & DatePart(DateInterval.Minute, Now), 2) & ":" & _
            Right("0" & DatePart(DateInterval.Second, Now), 2) & "]"

        Call LicenseApi.kn("USE_LICENSE_FILE", "PUT", _licenseFilePath, _
                                "", "", nowDate, _
                                "", "", "", "", "", "", "", "", _
                                0, _
                                "", "", "", "", "", "", "", _
                                "", "", "", "", "", "")

        Return True
' Reached only on an error, since the success path returns first; the function result stays False.
ErrorHandler:
        Dim errorNumber As Integer

        errorNumber = Err.Number
        MsgBox(Err.Description, MsgBoxStyle.Information, LicenseApi.RIlFtZ & " - " & "WF")
    End Function

    ''' <summary>
    ''' Returns True only when fewer than 25000 dates are stored, every stored date passes
    ''' IsDateValid, and the new date entry is written. On success it sets LicenseApi.jr to one more
    ''' than _usageCount, which GetUsageCount reports.
    ''' </summary>
    Private Function CheckDates() As Boolean
        If _dateCount >= 25000 Then Exit Function

        If _dateCount <> 0 Then
            Dim index As Short
            ' _dates is one-based, so the loop runs 1 to _dateCount; with no stored dates the
            ' checks are skipped and a first entry is written.
            For index = 1 To _dateCount
                If IsDateValid(_dates(index)) = False Then Exit Function
            Next
            ' _usageCount is passed with the first stored date, and the count set below uses
            ' whatever value it holds after this call.
            Call LicenseApi.kq(_dates(1), "NOW_LAST", _usageCount, 0, 0, 0, 0)
        End If

        If WriteDateEntry() = False Then Exit Function

        LicenseApi.jr = _usageCount + 1

        CheckDates = True
    End Function

    ''' <summary>
    ''' Reads the license file line by line and runs each line through LicenseApi.sjbHZ with mode 1.
    ''' It appends the text after the eight-character "[DATE]=[" prefix to _dates, and returns False
    ''' without reading when the file is absent. On an error it shows the message with the "RF"
    ''' suffix.
    ''' </summary>
    Private Function ReadDatesFromFile() As Boolean
        On Error GoTo ErrorHandler

        If System.IO.File.Exists(_licenseFilePath) = False Then Exit Function

        ' File number 1 is fixed here and in ReadLicenseFile, so the two readers must not overlap.
        FileOpen(1, _licenseFilePath, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)

        Dim oneLine As String
        Dim oneLineDate As String
        Do Until EOF(1)
            oneLine = LineInput(1)
            oneLineDate = LicenseApi.sjbHZ(1, oneLine)

            If oneLineDate <> "" And InStr(oneLineDate, "[DATE]") Then
                ' Mid from position 9 skips "[DATE]=[" and keeps at most 22 characters.
                oneLineDate = Mid(oneLineDate, 9, (22))

                _dateCount = _dateCount + 1
                ' ReDim Preserve grows the array by one slot per date, so earlier entries keep
                ' their positions.
                ReDim Preserve _dates(_dateCount)
                _dates(_dateCount) = oneLineDate
            End If

            oneLine = ""
            oneLineDate = ""
        Loop

        FileClose(1)

        Return True
ErrorHandler:
        Dim errorNumber As Integer

        errorNumber = Err.Number
        MsgBox(Err.Description, MsgBoxStyle.Information, LicenseApi.RIlFtZ & " - " & "RF")
    End Function

    ''' <summary>
    ''' Returns True only when usage stays below _evaluationDays, both flags left after the kq call
    ''' are below 2, and one of the inner patterns holds; otherwise it falls through with False.
    ''' </summary>
    Private Function IsDateValid(ByVal dateValue As String) As Boolean
        Dim usage As Short, dateCheck As Integer, appNumber As Integer
        Dim isDateGreater As Short, isAppNumGreater As Short

        Call LicenseApi.kq(dateValue, "NOW_LAST", usage, isDateGreater, isAppNumGreater, dateCheck, appNumber)
        If usage < _evaluationDays And isDateGreater < 2 And isAppNumGreater < 2 Then
            ' And binds tighter than Or. This accepts positive usage with the date flag 0 or ±1
            ' and the app flag 0, or with the date flag exactly 1 and the app flag ±1. CInt of
            ' True is -1, and Abs turns it into 1, so the bitwise And stays non-zero.
            If (usage > 0 And isDateGreater = 0 And isAppNumGreater = 0) Or (usage > 0 And System.Math.Abs(isDateGreater) = 1 And isAppNumGreater = 0) Or (usage > 0) And System.Math.Abs(CInt(isDateGreater = 1)) And (System.Math.Abs(isAppNumGreater) = 1) Then
                Return True
            ElseIf (usage = 0 And isDateGreater = 0 And isAppNumGreater = 0) AndAlso (dateCheck > 0 Or dateCheck = 0 And appNumber >= 0) Then
                Return True
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the license kind for the given company and product, or LicenseKind.None when
    ''' configuration, date checks or the dialog fail. displayMode 0 shows the dialog modally; any
    ''' other value decides from MMWznZ.Enabled in the first loop without showing the dialog.
    ''' </summary>
    Public Function CheckLicense(ByVal CompanyName As String, ByVal ProductName As String, ByVal displayMode As Short) As LicenseKind
        Dim loadResult As Short
        Dim firstRunCheck As Object
        Dim retryCheck As Object
        Dim validator As LicenseValidator

        ' Configuration validation runs only while pZ9NY is enabled, which SetControlsVisible
        ' controls.
        If _activationForm.pZ9NY.Enabled = True Then
            validator = New LicenseValidator
            validator.p9q9mZ(LicenseApi.EpPbU)
            ' Mode 3 loads the configuration into this object's fields, so _licenseType is current
            ' before lQzX0 is consulted.
            Call LoadLicenseData(3, "USE_CONFIG_FILE", LicenseApi.nDAPvZ, CompanyName, ProductName)

            loadResult = validator.lQzX0(CompanyName, ProductName)
            ' Codes 3 to 6 are fatal: the form is closed and released before the matching message,
            ' and the method returns None.
            If loadResult = 3 Or loadResult = 4 Or loadResult = 5 Or loadResult = 6 Then
                CheckLicense = LicenseKind.None
                validator = Nothing
                _activationForm.Close()
                _activationForm = Nothing
                Select Case loadResult
                    Case 3
                        MsgBox("System has not been configured properly", MsgBoxStyle.Critical, LicenseApi.RIlFtZ)
                    Case 4
                        MsgBox("Unable to retrieve license type." & vbCrLf & "Contact technical support at support@pelvera.example " & vbCrLf & "with the product name and version to obtain the correct license file.", MsgBoxStyle.Critical, LicenseApi.RIlFtZ)
                    Case 5
                        MsgBox("The current product and license file mismatch." & vbCrLf & "Contact technical support at support@pelvera.example " & vbCrLf & "with the product name and version to obtain the correct license file.", MsgBoxStyle.Critical, LicenseApi.RIlFtZ)
                    Case 6
                        MsgBox("The current product version and license file version mismatch." & vbCrLf & "Contact technical support at support@pelvera.example " & vbCrLf & "with product name and version to obtain the correct license file.", MsgBoxStyle.Critical, LicenseApi.RIlFtZ)
                End Select
                Exit Function
            End If
            LicenseApi.SjotZ = _licenseType
            ' Code 2 returns the Register result from kt at once, skipping the file and date
            ' checks.
            If loadResult = 2 Then
                CheckLicense = LicenseApi.kt(_licenseType, LicenseApi.LicenseAction.Register)
                validator = Nothing
                _activationForm.Close()
                _activationForm = Nothing
                Exit Function
            ElseIf loadResult = 0 Then
                validator.p9q9mZ(LicenseApi.EpPbU)
                validator.FdCNuZ(CompanyName, ProductName)
            End If
            LicenseApi.PL77wZ = validator.cm(CompanyName, ProductName)
            ' In Wrapped mode the value gains a copy of its own first and last characters at the
            ' ends, so "ABC" becomes "AABCC"; an empty value stays empty.
            If LicenseApi.jx = ActivationFlag.Wrapped Then

                Dim firstChar As String, lastChar As String, wrappedType As String
                firstChar = Left(LicenseApi.PL77wZ, 1)
                lastChar = Right(LicenseApi.PL77wZ, 1)
                wrappedType = firstChar & LicenseApi.PL77wZ & lastChar
                LicenseApi.PL77wZ = wrappedType

            End If
            validator = Nothing
        End If

        ' The file read returns the evaluation days and also fills _dates, _isOriginal and
        ' _alertProductName as side effects, which the branches below rely on.
        _evaluationDays = ReadLicenseFile()
        LicenseApi.N6HFAZ = _evaluationDays
        If _isOriginal = False Then

            If CheckDates() Then

                ' Each pass appends PL77wZ to rDtLU's existing text, so repeated passes lengthen
                ' it; the loop ends on Exit Do or when LicenseApi.jp is True at the top.
                Do Until LicenseApi.jp
                    If _statusMessage <> "" Then
                        SetStatusMessage(_statusMessage)
                    End If

                    _activationForm.rDtLU.Text = _activationForm.rDtLU.Text & LicenseApi.PL77wZ
                    _activationForm.S4X0FZ.Text = LicenseApi.PL77wZ

                    LicenseApi.jo = False
                    _activationForm.Text = LicenseApi.RIlFtZ
                    If displayMode = 0 Then
                        _activationForm.ShowDialog()
                    Else
                        If _activationForm.MMWznZ.Enabled = True Then
                            LicenseApi.jo = True
                        Else
                            LicenseApi.jo = False
                        End If
                    End If
                    ' jo True with jp False yields the Evaluate result; jo False with jp True
                    ' checks IsItFirstTime; any other pair returns None.
                    If LicenseApi.jo = True And LicenseApi.jp = False Then
                        CheckLicense = LicenseApi.kt(_licenseType, LicenseApi.LicenseAction.Evaluate)
                        Exit Do
                    ElseIf LicenseApi.jo = False And LicenseApi.jp = True Then

                        firstRunCheck = New LicenseValidator
                        ' firstRunCheck is declared Object, so IsItFirstTime is bound at run time.
                        ' When it returns True, the result is None and jp is reset so the dialog
                        ' is shown again.
                        If Not firstRunCheck.IsItFirstTime(CompanyName, ProductName, LicenseApi.EpPbU) Then

                            CheckLicense = LicenseApi.kt(_licenseType, LicenseApi.LicenseAction.Register)
                            Exit Do
                        End If

                        CheckLicense = LicenseKind.None
                        LicenseApi.jp = False
                    Else
                        CheckLicense = LicenseKind.None
                        Exit Do
                    End If
                Loop
            Else

                ' Failed date checks set LicenseApi.dECwmZ, which IsLicensed reads to skip its own
                ' date check on later reads.
                LicenseApi.dECwmZ = True
                Do Until LicenseApi.jp

                    If _statusMessage <> "" Then
                        SetStatusMessage(_statusMessage)
                    End If

                    _activationForm.rDtLU.Text = _activationForm.rDtLU.Text & LicenseApi.PL77wZ
                    _activationForm.S4X0FZ.Text = LicenseApi.PL77wZ

                    ' This branch replaces the form with a fresh instance on every pass; jo True
                    ' here falls to the Else branch and ends with None.
                    _activationForm = New ActivationForm
                    _activationForm.Show()

                    If displayMode = 0 Then
                        _activationForm.ShowDialog()
                    End If

                    If LicenseApi.jo = False And LicenseApi.jp = True Then
                        retryCheck = New LicenseValidator
                        If Not retryCheck.IsItFirstTime(CompanyName, ProductName, LicenseApi.EpPbU) Then

                            CheckLicense = LicenseApi.kt(_licenseType, LicenseApi.LicenseAction.Register)
                            Exit Do
                        End If

                        CheckLicense = LicenseKind.None
                        LicenseApi.jp = False
                    Else
                        CheckLicense = LicenseKind.None
                        Exit Do
                    End If
                Loop
            End If
        Else

            ' A file marked original or perpetual skips the dates and the dialog entirely.
            CheckLicense = LicenseApi.kt(_licenseType, LicenseApi.LicenseAction.Evaluate)
        End If

        ' Every path that reaches here closes and releases the form, so ShowMessage,
        ' SetStatusMessage and SetControlsVisible belong before this call.
        _activationForm.Close()
        _activationForm = Nothing

        ' Reloading overwrites LicenseApi.N6HFAZ with the configured days, replacing the value
        ' taken from the file at the start.
        Call LoadLicenseData(3, "USE_CONFIG_FILE", LicenseApi.nDAPvZ, CompanyName, ProductName)

        ' A non-None result is recomputed as the Evaluate result for the reloaded _licenseType, so
        ' the kind chosen inside the loops matters only as None versus not None.
        If CheckLicense <> LicenseKind.None Then
            CheckLicense = LicenseApi.kt(_licenseType, LicenseApi.LicenseAction.Evaluate)
        End If

    End Function

    ''' <summary>
    ''' With MsgWithSpace, "ABC" becomes " A B C", which the trim below turns into "A B C"; the
    ''' trimmed text is then copied to mw and mx.
    ''' </summary>
    Public Sub ShowMessage(ByVal message As String, Optional ByRef MsgWithSpace As Boolean = False)
        _activationForm.mu.Text = ""
        If MsgWithSpace Then
            Dim index As Short
            For index = 1 To (Len(message))
                _activationForm.mu.Text = _activationForm.mu.Text & " " & Mid(message, index, 1)
            Next
        Else
            _activationForm.mu.Text = message
        End If
        ' When both the title and the version are set, they replace the message text, though the
        ' message still seeds _alertProductName.
        If LicenseApi.RIlFtZ <> "" And LicenseApi.jz <> "" Then
            _activationForm.mu.Text = LicenseApi.RIlFtZ & vbCrLf & "Version: " & LicenseApi.jz
        End If
        If _alertProductName = "" Then
            _alertProductName = message
        End If

        _activationForm.mu.Text = Trim(_activationForm.mu.Text)
        _activationForm.mw.Text = Trim(_activationForm.mu.Text)
        _activationForm.mx.Text = Trim(_activationForm.mu.Text)
    End Sub

    Private Sub MarkAsOriginal()
        _isOriginal = True
    End Sub

    ''' <summary>
    ''' Reads the whole license file, transforms it through sjbHZ, splits it on LicenseApi.ZJyDE and
    ''' handles each entry by its bracketed prefix. It returns the evaluation days from the file, or
    ''' 0 when the file is missing or the period is perpetual or empty.
    ''' </summary>
    Private Function ReadLicenseFile() As Short
        On Error GoTo ErrorHandler

        Dim index As Short
        Dim fileNumber As Integer
        Dim decryptedText As String
        Dim oneEntry As String
        Dim allText As String = ""
        oneEntry = ""

        ' Cleared first so a file without these entries leaves evaluation unlimited; LicenseApi.jq
        ' is cleared too and updated only at the end of a successful read.
        _evaluationLimited = False
        LicenseApi.jq = False

        If System.IO.File.Exists(_licenseFilePath) = False Then Exit Function

        Dim oneLine As String = ""
        decryptedText = ""
        fileNumber = 0
        Dim entries As Object
        FileClose(fileNumber)

        FileOpen(1, _licenseFilePath, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        Do Until EOF(1)
            oneLine = LineInput(1)
            allText = allText & oneLine
            oneLine = ""
        Loop

        FileClose(1)
        decryptedText = LicenseApi.sjbHZ(1, allText)

        entries = Split(decryptedText, LicenseApi.ZJyDE, , CompareMethod.Binary)
        For index = LBound(entries) To UBound(entries)
            oneEntry = entries(index)
            If InStr(oneEntry, "[ORIGINAL]=[YES]") Then
                ' "[ORIGINAL]=[" is 12 characters, so Mid from 13 with length Len-13 also drops
                ' the closing bracket.
                oneEntry = Mid(oneEntry, 13, Len(oneEntry) - 13)
                MarkAsOriginal()
            ElseIf InStr(oneEntry, "[EVALUATIONPERIOD]=[") Then
                ' "[EVALUATIONPERIOD]=[" is 20 characters. "[EVALUATIONPERIOD]=[30]" has length
                ' 23, so Mid(.,21,2) gives "30", which becomes the Short 30 when assigned as the
                ' result.
                oneEntry = Mid(oneEntry, 21, Len(oneEntry) - 21)
                If LCase(oneEntry) = "perpetual" Then
                    _isOriginal = True
                ElseIf oneEntry <> "" Then
                    ' A non-numeric value makes this conversion raise, which sends control to the
                    ' error handler with the result still 0.
                    ReadLicenseFile = oneEntry
                End If
                _evaluationLimited = True
            ElseIf InStr(oneEntry, "[ALWAYSRUN]=[YES]") Then
                _evaluationLimited = False
            ElseIf InStr(oneEntry, "[PRODUCTNAME]=[") Then
                oneEntry = Mid(oneEntry, 16, Len(oneEntry) - 16)
                If oneEntry <> "" And _alertProductName = "" Then
                    _alertProductName = Trim(oneEntry)
                End If
            ElseIf InStr(oneEntry, "[DATE]=[") And _dateCount < 25000 Then
                _dateCount = _dateCount + 1
                ReDim Preserve _dates(_dateCount)
                _dates(_dateCount) = Mid(oneEntry, 9, Len(oneEntry) - 9)
            End If
            oneEntry = ""
        Next index

        LicenseApi.jq = _evaluationLimited
        Exit Function

' Errors are swallowed: the result set so far is returned, and LicenseApi.jq keeps the False
' written at the start.
ErrorHandler:
        Dim errorNumber As Integer

        errorNumber = Err.Number
    End Function

    ''' <summary>
    ''' Shows a non-empty message in mv and remembers the first message in _statusMessage. It sets
    ''' LicenseApi.kb to the message, or to a fixed rights notice when the message is empty.
    ''' </summary>
    Public Sub SetStatusMessage(ByVal message As String)
        If message <> "" Then
            _activationForm.mv.Text = message
        End If
        ' An empty first call stores "", so a later non-empty message can still take its place.
        If _statusMessage = "" Then
            _statusMessage = message
        End If
        If message = "" Then
            LicenseApi.kb = "Pelvera Software Systems Private Limited. All rights reserved."
        Else
            LicenseApi.kb = message
        End If
    End Sub

    ''' <summary>
    ''' Reports LicenseApi.N6HFAZ, which holds the file's evaluation days after ReadLicenseFile or
    ''' the configured days after a mode-3 load, whichever ran last.
    ''' </summary>
    Public Function GetEvaluationDays() As Short
        Dim evaluationDays As Short
        evaluationDays = LicenseApi.N6HFAZ
        Return evaluationDays
    End Function

    ''' <summary>
    ''' Reports LicenseApi.jr, which CheckDates sets to _usageCount plus one after a successful
    ''' check.
    ''' </summary>
    Public Function GetUsageCount() As Short
        Dim usageCount As Short
        usageCount = LicenseApi.jr
        Return usageCount
    End Function

    Public Function GetRegistrationKey() As String
        Dim registrationKey As String
        registrationKey = _registrationKey
        Return registrationKey
    End Function

    ''' <summary>
    ''' Adds a backslash only when it is missing, so "D:\App" and "D:\App\" give the same path; an
    ''' empty folder is ignored. LicenseApi.jw is read now, so LicenseFileName must be set before
    ''' this call.
    ''' </summary>
    Public Sub SetLicenseFolder(ByVal folderPath As String)
        If folderPath <> "" Then
            If Right(folderPath, 1) <> "\" Then
                _licenseFilePath = folderPath & "\" & LicenseApi.jw
                LicenseApi.hOjN9Z = folderPath & "\License.txt"
            Else
                _licenseFilePath = folderPath & LicenseApi.jw
                LicenseApi.hOjN9Z = folderPath & "License.txt"
            End If
            ' The folder is stored as given, trailing backslash included; CheckLicense passes it
            ' to p9q9mZ and IsItFirstTime.
            LicenseApi.EpPbU = folderPath
        End If
    End Sub

    ''' <summary>
    ''' Resets LicenseApi.jp and sets the default file names, website and activation flag; the
    ''' properties below overwrite them.
    ''' </summary>
    Private Sub Initialize()
        LicenseApi.jp = False
        LicenseApi.JCVnFZ = "www.pelvera.example"
        LicenseApi.ju = "Fennodex.cfg"
        LicenseApi.jv = "Actinfo.txt"
        LicenseApi.jw = "Fennodex.lic"
        LicenseApi.jx = ActivationFlag.[Default]
    End Sub

    ''' <summary>
    ''' The form is created before Initialize, so the form-touching methods have an instance until
    ''' CheckLicense releases it.
    ''' </summary>
    Public Sub New()
        _activationForm = New ActivationForm
        Initialize()
    End Sub

    Public Property DialogTitle() As Object
        Get
        End Get
        Set(ByVal Value As Object)
            ' Writes to the current form's gd, so it must be set while _activationForm exists.
            _activationForm.gd = Value
        End Set
    End Property

    Public Property WebsiteUrl() As Object
        Get
            WebsiteUrl = LicenseApi.JCVnFZ
        End Get
        Set(ByVal Value As Object)
            LicenseApi.JCVnFZ = Value
        End Set
    End Property

    Public Property ConfigFileName() As Object
        Get
            ConfigFileName = LicenseApi.ju
        End Get
        Set(ByVal Value As Object)
            ' Empty values are ignored, so the default from Initialize stays.
            If Value <> "" Then
                LicenseApi.ju = Value
            End If
        End Set
    End Property

    Public Property ActivationInfoFileName() As Object
        Get
            ActivationInfoFileName = LicenseApi.jv
        End Get
        Set(ByVal Value As Object)
            If Value <> "" Then
                LicenseApi.jv = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Selecting Wrapped makes CheckLicense add the first and last characters around PL77wZ.
    ''' </summary>
    Public Property ActivationMode() As ActivationFlag
        Get
            ActivationMode = LicenseApi.jx
        End Get
        Set(ByVal Value As ActivationFlag)
            LicenseApi.jx = Value
        End Set
    End Property

    Public Property LicenseFileName() As Object
        Get
            LicenseFileName = LicenseApi.jw
        End Get
        Set(ByVal Value As Object)
            If Value <> "" Then
                LicenseApi.jw = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' RIlFtZ is the title of every message box here and of the activation form.
    ''' </summary>
    Public WriteOnly Property ApplicationTitle() As Object
        Set(ByVal Value As Object)
            LicenseApi.RIlFtZ = Value
        End Set
    End Property

    ''' <summary>
    ''' ConfigureLicense passes jy as the company key when it reloads the configuration.
    ''' </summary>
    Public WriteOnly Property ProductCode() As Object
        Set(ByVal Value As Object)
            LicenseApi.jy = Value
        End Set
    End Property

    ''' <summary>
    ''' Together with ApplicationTitle this makes ShowMessage replace its text with the title and
    ''' version; ConfigureLicense passes jz as the product key.
    ''' </summary>
    Public WriteOnly Property ProductVersion() As Object
        Set(ByVal Value As Object)
            LicenseApi.jz = Value
        End Set
    End Property

    Public ReadOnly Property Owner() As String
        Get
            Owner = _owner
        End Get
    End Property

    Public ReadOnly Property LicenseType() As String
        Get
            LicenseType = _licenseType
        End Get
    End Property

    Public ReadOnly Property Edition() As String
        Get
            Edition = _edition
        End Get
    End Property

    Public ReadOnly Property BuildNumber() As String
        Get
            BuildNumber = _buildNumber
        End Get
    End Property

    ''' <summary>
    ''' Each read rereads the license file and, when dECwmZ is False, runs CheckDates, which writes
    ''' a new date entry, so reading this property changes the file.
    ''' </summary>
    Public ReadOnly Property IsLicensed() As Boolean
        Get
            _evaluationDays = ReadLicenseFile()
            LicenseApi.N6HFAZ = _evaluationDays
            Dim licensed As Boolean
            ' Before the overrides, the result is True when dECwmZ was already set or CheckDates
            ' fails; otherwise it copies dECwmZ, which CheckDates does not change.
            If LicenseApi.dECwmZ = False Then
                If CheckDates() = True Then
                    If LicenseApi.dECwmZ = False Then
                        licensed = False
                    Else
                        licensed = True
                    End If
                Else
                    licensed = True
                End If
            Else
                licensed = True
            End If

            ' Single and multi license types force False, but a non-empty expiry that ko accepts
            ' sets it back to True, since that check runs last.
            If _licenseType = "Multi License" Or _licenseType = "Single License" Then
                licensed = False
            End If

            If _expiryDate <> "" Then
                If LicenseApi.ko(_expiryDate) = True Then
                    licensed = True
                End If
            End If
            Return licensed
        End Get
    End Property

    Public ReadOnly Property Channel() As String
        Get
            Channel = _channel
        End Get
    End Property

    Public ReadOnly Property Distributor() As String
        Get
            Distributor = _distributor
        End Get
    End Property

    Public ReadOnly Property ReferenceId() As String
        Get
            ReferenceId = _referenceId
        End Get
    End Property

    Public ReadOnly Property HasValidFrom() As Boolean
        Get
            ' Starts False and becomes True only when _validFrom is non-empty and kp accepts it;
            ' the license-type test leaves it False.
            Dim hasDate As Boolean
            If _licenseType = "Multi License" Or _licenseType = "Single License" Then
                hasDate = False
            End If

            If _validFrom <> "" Then
                If LicenseApi.kp(_validFrom) = True Then
                    hasDate = True
                End If
            End If

            HasValidFrom = hasDate
        End Get
    End Property

    Public ReadOnly Property ValidUntilLabel() As String
        Get
            ' The default label is stored on first read, so later reads return the same text.
            If _validUntilLabel = "" Then
                _validUntilLabel = "Valid Until"
            End If

            ValidUntilLabel = _validUntilLabel
        End Get
    End Property

    Public ReadOnly Property ExpiryDate() As String
        Get
            ExpiryDate = _expiryDate
        End Get
    End Property

    Public ReadOnly Property ValidFromLabel() As String
        Get
            If _validFromLabel = "" Then
                _validFromLabel = "Valid From"
            End If

            ValidFromLabel = _validFromLabel
        End Get
    End Property

    Public ReadOnly Property ValidFromValue() As String
        Get
            ValidFromValue = _validFrom
        End Get
    End Property

    ''' <summary>
    ''' _expiryDate is converted to a Date for the comparison, so it must hold a parseable date; an
    ''' empty value makes the conversion throw. Before expiry the kq result plus one is returned, so
    ''' a 0 from kq reports 1 day; at or after expiry the result is 0.
    ''' </summary>
    Public Function DaysRemaining() As Short
        Dim compareResult As Integer = 0
        Dim daysLeft As Short
        compareResult = Date.Compare(Now, _expiryDate)
        If compareResult < 0 Then
            Call LicenseApi.kq(_expiryDate, "NOW_FIRST", daysLeft, 0, 0, 0, 0)
            daysLeft = daysLeft + 1
        Else
            daysLeft = 0
        End If

        Return daysLeft
    End Function

    Public ReadOnly Property SupportPhone() As String
        Get
            SupportPhone = _supportPhone
        End Get
    End Property

    Public ReadOnly Property SupportEmail() As String
        Get
            SupportEmail = _supportEmail
        End Get
    End Property

    Public WriteOnly Property LicenseKey() As Object
        Set(ByVal Value As Object)
            LicenseApi.ka = Value
        End Set
    End Property

    Public ReadOnly Property SupportInfo() As String
        Get
            SupportInfo = _supportInfo
        End Get
    End Property

    ''' <summary>
    ''' Shows ActivationForm2 modally and reads LicenseApi.zaE94 as the result before reloading the
    ''' configuration keyed by product code and version, so the read-only properties reflect the new
    ''' state.
    ''' </summary>
    Public Function ConfigureLicense() As LicenseKind

        _activationDialog = New ActivationForm2
        _activationDialog.ShowDialog()
        _activationDialog.Close()
        Dim result As LicenseKind = LicenseApi.zaE94
        Call LoadLicenseData(3, "USE_CONFIG_FILE", LicenseApi.nDAPvZ, LicenseApi.jy, LicenseApi.jz)
        Return result

    End Function

    ''' <summary>
    ''' In modes 1 and 2 the loaded values go only to the ByRef arguments. Any other mode, such as
    ''' the 3 used throughout, copies them into this object's fields and LicenseApi.N6HFAZ. The
    ''' Short result is never assigned, so callers get 0.
    ''' </summary>
    Private Function LoadLicenseData(ByVal mode As Short, ByVal source As String, ByVal configPath As String, ByVal companyKey As String, ByVal productKey As String, _
        Optional ByRef customer As String = "", Optional ByRef serial As String = "", Optional ByRef activation As String = "", _
        Optional ByRef kind As String = "", Optional ByRef days As Short = 0, Optional ByRef extra As String = "") As Short
        On Error GoTo ErrorHandler

        Dim companyText As String = ""
        Dim productText As String = ""
        Dim customerText As String = ""
        Dim versionText As String = ""
        Dim serialText As String = ""
        Dim activationText As String = ""
        Dim licenseTypeText As String = ""
        Dim editionText As String = ""
        Dim buildText As String = ""
        Dim daysValue As Short
        Dim channelText As String = ""
        Dim ownerText As String = ""
        Dim distributorText As String = ""
        Dim keyText As String = ""
        Dim referenceText As String = ""
        Dim expiryText As String = ""
        Dim extraText As String = ""
        Dim validFromText As String = ""
        Dim validUntilLabelText As String = ""
        Dim validFromLabelText As String = ""
        Dim phoneText As String = ""
        Dim emailText As String = ""
        Dim supportText As String = ""

        Call LicenseApi.kn(source, "GET", configPath, companyKey, productKey, _
                    companyText, productText, customerText, versionText, serialText, activationText, _
                    licenseTypeText, editionText, buildText, daysValue, _
                    channelText, ownerText, distributorText, keyText, referenceText, expiryText, _
                    extraText, validFromText, validUntilLabelText, validFromLabelText, phoneText, emailText, supportText)

        If mode = 1 Or mode = 2 Then
            customer = customerText
            serial = serialText
            activation = activationText
            kind = licenseTypeText
            extra = extraText
            days = daysValue
        Else
            _companyName = companyText
            _productName = productText
            _productVersion = versionText
            _licenseType = licenseTypeText
            _edition = editionText
            _buildNumber = buildText
            LicenseApi.N6HFAZ = daysValue
            _channel = channelText
            _owner = ownerText
            _distributor = distributorText
            _registrationKey = keyText
            _referenceId = referenceText
            _expiryDate = expiryText
            extra = extraText
            _validFrom = validFromText
            _validUntilLabel = validUntilLabelText
            _validFromLabel = validFromLabelText
            _supportPhone = phoneText
            _supportEmail = emailText
            _supportInfo = supportText
        End If

' Without an error, control falls through this label with Err.Number 0 and the function simply
' ends.
ErrorHandler:
        If Err.Number > 0 Then
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Shows the registration form modally, passing this manager, empty path settings and no
    ''' callbacks; ownerWindow must implement IWin32Window, or the CType raises
    ''' InvalidCastException.
    ''' </summary>
    Public Sub ShowRegistrationDialog(ByVal ownerWindow As Object, ByVal isRequired As Boolean, ByVal context As Object, ByVal caption As String, ByVal message As String)
        Dim registrationDialog As b.RegistrationForm = New b.RegistrationForm(Me, isRequired, context, caption, message, "", "", False, Nothing, Nothing)
        registrationDialog.ShowDialog(CType(ownerWindow, IWin32Window))
        registrationDialog = Nothing
    End Sub

    ''' <summary>
    ''' Same as the shorter overload, but it forwards the app data paths, whether the path may
    ''' change, and both callbacks.
    ''' </summary>
    Public Sub ShowRegistrationDialog(ByVal ownerWindow As Object, ByVal isRequired As Boolean, ByVal context As Object, ByVal caption As String, ByVal message As String, ByVal appDataPath As String, ByVal defaultPath As String, ByVal allowPathChange As Boolean, ByVal pathChangedCallback As AppDataPathHandler, ByVal activatedCallback As LicenseTypeHandler)
        Dim registrationDialog As b.RegistrationForm = New b.RegistrationForm(Me, isRequired, context, caption, message, appDataPath, defaultPath, allowPathChange, pathChangedCallback, activatedCallback)
        registrationDialog.ShowDialog(CType(ownerWindow, IWin32Window))
        registrationDialog = Nothing
    End Sub

    ''' <summary>
    ''' Same load as LoadLicenseData, but the field mode also clears dECwmZ, _dateCount and
    ''' _usageCount. The next IsLicensed or CheckLicense then rebuilds the date list from index 1
    ''' instead of appending to old entries.
    ''' </summary>
    Public Sub RefreshLicenseData(ByVal mode As Short, ByVal source As String, ByVal configPath As String, ByVal companyKey As String, ByVal productKey As String, _
        Optional ByRef customer As String = "", Optional ByRef serial As String = "", Optional ByRef activation As String = "", _
        Optional ByRef kind As String = "", Optional ByRef days As Short = 0, Optional ByRef extra As String = "")
        On Error GoTo ErrorHandler

        Dim companyText As String = ""
        Dim productText As String = ""
        Dim customerText As String = ""
        Dim versionText As String = ""
        Dim serialText As String = ""
        Dim activationText As String = ""
        Dim licenseTypeText As String = ""
        Dim editionText As String = ""
        Dim buildText As String = ""
        Dim daysValue As Short
        Dim channelText As String = ""
        Dim ownerText As String = ""
        Dim distributorText As String = ""
        Dim keyText As String = ""
        Dim referenceText As String = ""
        Dim expiryText As String = ""
        Dim extraText As String = ""
        Dim validFromText As String = ""
        Dim validUntilLabelText As String = ""
        Dim validFromLabelText As String = ""
        Dim phoneText As String = ""
        Dim emailText As String = ""
        Dim supportText As String = ""

        Call LicenseApi.kn(source, "GET", configPath, companyKey, productKey, _
                    companyText, productText, customerText, versionText, serialText, activationText, _
                    licenseTypeText, editionText, buildText, daysValue, _
                    channelText, ownerText, distributorText, keyText, referenceText, expiryText, _
                    extraText, validFromText, validUntilLabelText, validFromLabelText, phoneText, emailText, supportText)

        If mode = 1 Or mode = 2 Then
            customer = customerText
            serial = serialText
            activation = activationText
            kind = licenseTypeText
            extra = extraText
            days = daysValue
        Else
            _companyName = companyText
            _productName = productText
            _productVersion = versionText
            _licenseType = licenseTypeText
            _edition = editionText
            _buildNumber = buildText
            LicenseApi.N6HFAZ = daysValue
            _channel = channelText
            _owner = ownerText
            _distributor = distributorText
            _registrationKey = keyText
            _referenceId = referenceText
            _expiryDate = expiryText
            extra = extraText
            _validFrom = validFromText
            _validUntilLabel = validUntilLabelText
            _validFromLabel = validFromLabelText
            _supportPhone = phoneText
            _supportEmail = emailText
            _supportInfo = supportText
            LicenseApi.dECwmZ = False
            _dateCount = 0
            _usageCount = 0
        End If

ErrorHandler:
        If Err.Number > 0 Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Public because RaiseEvent works only inside the declaring class; handlers run synchronously
    ''' on the caller's thread.
    ''' </summary>
    Public Sub RaiseChanged()
        RaiseEvent Changed()
    End Sub

    ''' <summary>
    ''' Only Wrapped changes behaviour here, in CheckLicense.
    ''' </summary>
    Public Enum ActivationFlag
        [Default] = 0
        Wrapped = 1
    End Enum

    ''' <summary>
    ''' None is the result of each failing path in CheckLicense.
    ''' </summary>
    Public Enum LicenseKind
        None = 0
        Trial = 1
        SingleUser = 2
        MultiUser = 3
        Perpetual = 4
        Subscription = 5
    End Enum

    ''' <summary>
    ''' LicenseTypeHandler and AppDataPathHandler are only forwarded to the registration form here.
    ''' </summary>
    Public Delegate Sub LicenseTypeHandler(ByVal activatedLicenseType As LicenseKind)
    Public Delegate Sub ChangedHandler()
    Public Delegate Sub AppDataPathHandler(ByVal oldAppDataPath As String, ByVal newAppDataPath As String)
End Class
