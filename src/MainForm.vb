' Lists the Morph-IC devices reported by the native morphprg library, lets the user open one,
' reset it, and load a configuration file into it. The constructor disables the Program and Reset
' buttons and fills the combo box with "Name(Serial)" entries. Selecting an entry parses it back,
' closes any open device and opens the chosen one, storing its handle in mpHandle. Reset, Program
' and form closing act only while mpHandle is nonzero. Failing status codes are turned into
' English text by the library and shown in a message box.
Option Explicit On

Partial Public Class MainForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ProgramButton.Enabled = False
        ' Both buttons stay disabled until a combo box selection succeeds in opening a device, so
        ' Reset and Program cannot run before a device is chosen.
        ResetButton.Enabled = False
        ' Runs after InitializeComponent because it fills DeviceNamesComboBox, which must already
        ' exist; nothing else in this form refills the list.
        Call PopulateDeviceNamesComboBox()

    End Sub

#Region "Global Variables"
    'Structure PDEVICE_NAMES
    Public Structure PDEVICE_NAMES
        'This declaration may not be needed
        Public DeviceNames()() As Char
    End Structure
    ''' <summary>
    ''' Zero means no device is open. OpenSelectedMorphICDevice sets it, and the Reset, Program and
    ''' Closing handlers skip their device calls while it is zero.
    ''' </summary>
    Private mpHandle As Integer = 0
    ''' <summary>
    ''' Filled from the text box only when Program is clicked, so edits to the box after browsing
    ''' are honoured.
    ''' </summary>
    Private RBFFileName As String

    'Constant Declarations to match corresponding Constant Declarations in MorphProgrammer.H
    Private Const SUCCESS As Integer = 0
    ''' <summary>
    ''' These sizes preallocate null-filled buffer strings and are passed as the BufferSize
    ''' argument, so the library is told the true capacity of each buffer.
    ''' </summary>
    Private Const MAX_NUM_DEVICE_NAME_CHARS As Integer = 50
    Private Const MAX_NUM_SERIAL_NUMBER_CHARS As Integer = 50
    Private Const MAX_NUM_DLL_VERSION_CHARS As Integer = 10
    Private Const MAX_NUM_ERROR_MESSAGE_CHARS As Integer = 100

    ''' <summary>
    ''' Joined with Version_Num in MainForm_Load to give the window title "Morph-IC Configuration
    ''' Data Loader V1.0".
    ''' </summary>
    Private Const App_Title As String = "Morph-IC Configuration Data Loader V"
    Private Const Version_Num As String = "1.0"
#End Region

#Region "DLL Declarations" 'to match corresponding declarations in MorphProgrammer.H
    ''' <summary>
    ''' Every import returns a status code compared against SUCCESS. String arguments are buffers
    ''' the callers preallocate and then read back after the call, so the code relies on the library
    ''' writing into them.
    ''' </summary>
    Private Declare Function GetNumMorphICDevices Lib "morphprg" _
    Alias "GetNumMorphICDevices" (ByRef nDeviceNamesReturned As Long) As Integer

    Private Declare Function GetMorphICDeviceName Lib "morphprg" _
    Alias "GetMorphICDeviceName" (ByVal DeviceIndex As Integer, ByVal DeviceName As String, ByVal BufferSize As Integer) As Integer

    Private Declare Function GetNumMorphICDeviceSerialNumbers Lib "morphprg" _
    Alias "GetNumMorphICDeviceSerialNumbers" (ByVal DeviceName As String, ByRef nDeviceSerialNumbersReturned As Long) As Integer

    Private Declare Function GetMorphICDeviceSerialNumber Lib "morphprg" _
    Alias "GetMorphICDeviceSerialNumber" (ByVal DeviceName As String, ByVal SerialNumberIndex As Integer, ByVal SerialNumber As String, ByVal BufferSize As Integer) As Integer

    Private Declare Function GetListMorphICDevices Lib "morphprg" _
    Alias "GetListMorphICDevices" (ByVal DeviceNames As String, ByVal nBufferSize As Integer, ByRef lpnDeviceNamesReturned As Long) As Integer

    Private Declare Function GetListMorphICDeviceSerialNumbers Lib "morphprg" _
    Alias "GetListMorphICDeviceSerialNumbers" (ByVal DeviceName As Object, ByVal nSerialNumbers As Long, ByVal nBufferSize As Integer, ByVal nSerialNumbersReturned As Long) As Integer

    Private Declare Function OpenSpecifiedMorphICDevice Lib "morphprg" _
    Alias "OpenSpecifiedMorphICDevice" (ByVal DeviceName As String, ByVal SerialNumber As String, ByRef mpHandle As Long) As Integer

    Private Declare Function OpenMorphICDevice Lib "morphprg" _
    Alias "OpenMorphICDevice" (ByRef mpHandle As Long) As Integer

    Private Declare Function InitMorphICDevice Lib "morphprg" _
    Alias "InitMorphICDevice" (ByVal mpHandle As Integer) As Integer

    Private Declare Function ProgramMorphICDevice Lib "morphprg" _
    Alias "ProgramMorphICDevice" (ByVal mpHandle As Integer, ByVal FileName As String) As Integer

    Private Declare Function IsMorphICDeviceProgrammed Lib "morphprg" _
    Alias "IsMorphICDeviceProgrammed" (ByVal mpHandle As Integer, ByRef lpbProgramState As Long) As Integer

    Private Declare Function CloseMorphICDevice Lib "morphprg" _
    Alias "CloseMorphICDevice" (ByVal mpHandle As Integer) As Integer

    Private Declare Function GetMorphICDllVersion Lib "morphprg" _
    Alias "GetMorphICDllVersion" (ByVal DllVersion As String, ByVal BufferSize As Integer) As Integer

    Private Declare Function GetMorphICErrorCodeString Lib "morphprg" _
    Alias "GetMorphICErrorCodeString" (ByVal Language As String, ByVal StatusCode As Integer, ByVal ErrorMessage As String, ByVal BufferSize As Integer) As Integer
#End Region

#Region "VBNET specific subroutines"
    ''' <summary>
    ''' Returns the characters before the first null. For a buffer holding "AB" followed by nulls,
    ''' the first loop stops at Counter 2, VBString gets indexes 0 to 1, and "AB" is returned. A
    ''' leading null gives an empty array and an empty string. The buffer must contain a null, or
    ''' Chars runs past the end and throws.
    ''' </summary>
    Private Function ConvertDLLStringToVBString(ByRef DLLString As String) As String
        Dim Counter As Integer = 0
        Dim VBString() As Char

        'Find the length of the string
        Do While DLLString.Chars(Counter) <> vbNullChar
            Counter = Counter + 1
        Loop

        'Copy over the chars from DLLString to VBString
        ReDim VBString((Counter - 1))
        Counter = 0
        Do While DLLString.Chars(Counter) <> vbNullChar
            VBString(Counter) = DLLString.Chars(Counter)
            Counter = Counter + 1
        Loop

        Return New String(VBString)
    End Function

    ''' <summary>
    ''' A name counts as present when a listed "Name(Serial)" entry starts with it and its "(".
    ''' </summary>
    Private Function IsDevicePresentInDeviceNamesComboBox(ByRef DeviceName As String) As Boolean
        'This function answers the question:
        'Is DeviceName already present in DeviceNamesComboBox?
        Dim PresentFlag As Boolean = False
        ' The scan stops at the first match. The "(" suffix keeps "Dev" from matching an entry
        ' such as "Dev2(7)", while "Dev(7)" does match.
        Dim Index As Object = 0
        Dim DeviceNamesComboBoxItem As Object
        Dim DeviceNamesComboBoxItemString As String

        'Checking to see if DeviceNamesComboBox is already populated 
        If DeviceNamesComboBox.Items.Count > 0 Then
            Do While Index < DeviceNamesComboBox.Items.Count And PresentFlag = False
                DeviceNamesComboBoxItem = DeviceNamesComboBox.Items(Index)
                DeviceNamesComboBoxItemString = DeviceNamesComboBoxItem.ToString
                ' VB treats an empty string as equal to vbNullString, so blank items are skipped.
                If DeviceNamesComboBoxItemString <> vbNullString Then
                    If DeviceNamesComboBoxItemString.StartsWith(DeviceName & "(", StringComparison.Ordinal) Then
                        'Device already present
                        PresentFlag = True
                    End If
                End If
                Index = Index + 1
            Loop
        End If

        Return PresentFlag
    End Function

    ''' <summary>
    ''' Rebuilds the combo box with one "Name(Serial)" item per serial number of each reported
    ''' device name. A name is skipped if it is already listed. Its serials are queried by name, so
    ''' a repeated name would otherwise add the same entries again.
    ''' </summary>
    Private Sub PopulateDeviceNamesComboBox()

        Dim StatusCode As Integer = 0
        Dim DeviceName As String = New String(Chr(0), MAX_NUM_DEVICE_NAME_CHARS)
        Dim FormattedStringItem As String
        Dim DeviceNameVBString As String
        Dim SerialNumberVBString As String
        Dim DeviceIndex As Integer = 0
        Dim SerialNumberIndex As Integer = 0
        Dim SerialNumber As String = New String(Chr(0), MAX_NUM_SERIAL_NUMBER_CHARS)
        Dim ErrorMessage As String = New String(Chr(0), MAX_NUM_ERROR_MESSAGE_CHARS)
        Dim nDeviceNamesReturned As Long = 0
        Dim nSerialNumbersReturned As Long = 0
        Dim StatusCodeMessengerLanguage As String

        ' StatusCode is overwritten by each later library call, so only the status of the last
        ' call reaches the error check at the end. With no devices, the status of this count query
        ' is the one reported.
        StatusCode = GetNumMorphICDevices(nDeviceNamesReturned)
        DeviceNamesComboBox.Items.Clear()

        If nDeviceNamesReturned > 0 Then
            For DeviceIndex = 0 To (nDeviceNamesReturned - 1)
                ' The same DeviceName buffer is reused for every index and passed straight back to
                ' the serial-number calls, still null-padded as the library returned it.
                StatusCode = GetMorphICDeviceName(DeviceIndex, DeviceName, MAX_NUM_DEVICE_NAME_CHARS)
                If StatusCode = SUCCESS Then
                    ' The serial count is fetched before the duplicate check. For a repeated name
                    ' it is simply unused.
                    StatusCode = GetNumMorphICDeviceSerialNumbers(DeviceName, nSerialNumbersReturned)
                    DeviceNameVBString = ConvertDLLStringToVBString(DeviceName)
                    If (IsDevicePresentInDeviceNamesComboBox(DeviceNameVBString) = False) Then
                        If nSerialNumbersReturned > 0 Then
                            For SerialNumberIndex = 0 To (nSerialNumbersReturned - 1)
                                StatusCode = GetMorphICDeviceSerialNumber(DeviceName, SerialNumberIndex, SerialNumber, MAX_NUM_SERIAL_NUMBER_CHARS)
                                If StatusCode = SUCCESS Then
                                    SerialNumberVBString = ConvertDLLStringToVBString(SerialNumber)
                                    ' OpenSelectedMorphICDevice parses this "Name(Serial)"
                                    ' format back, so a name must not contain "(" or ")".
                                    FormattedStringItem = DeviceNameVBString & "(" & SerialNumberVBString & ")"
                                    DeviceNamesComboBox.Items.Add(FormattedStringItem)
                                End If
                            Next SerialNumberIndex
                        End If
                    End If
                End If
            Next DeviceIndex
        End If
        ' Earlier failures inside the loops are hidden if a later call succeeds. For example, a
        ' failed name lookup followed by a successful one shows no message.
        If StatusCode <> SUCCESS Then
            StatusCodeMessengerLanguage = "EN"
            ' The library writes the English text into ErrorMessage, and the buffer is shown
            ' as-is.
            GetMorphICErrorCodeString(StatusCodeMessengerLanguage, StatusCode, ErrorMessage, MAX_NUM_ERROR_MESSAGE_CHARS)
            MsgBox(ErrorMessage)
        End If
    End Sub

    ''' <summary>
    ''' Only the chosen path reaches the form, through the text box. ProgramButton_Click reads that
    ''' box later, and the library opens the file itself.
    ''' </summary>
    Private Sub BrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        Dim MyFileDialog As New OpenFileDialog()
        Dim MyFileStream As IO.Stream

        'Open a standard windows file browsing box and requests the user to enter a filename.  
        'All this functionality is built into the dialog box 
        MyFileDialog.InitialDirectory = Application.StartupPath
        MyFileDialog.Filter = "RBF)|*.rbf"
        MyFileDialog.FilterIndex = 0
        MyFileDialog.RestoreDirectory = True

        ' On Cancel the text box keeps its previous contents.
        If MyFileDialog.ShowDialog() = DialogResult.OK Then
            'Load the filename from the dialog box to the text box.
            ConfigurationFileNameTextBox.Text = MyFileDialog.FileName
            'This code does not do anything with myfilestream
            MyFileStream = MyFileDialog.OpenFile()
            ' OpenFile opens the chosen file, and it is closed at once here.
            If Not (MyFileStream Is Nothing) Then
                MyFileStream.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits "Name(Serial)" at the first "(" and first ")". For "Dev(42)", "(" is at 3, giving
    ''' name "Dev". ")" is at 6, so the serial starts at 4 with length 6-4=2, giving "42". If either
    ''' bracket is missing, no device is opened and SUCCESS is returned with mpHandle still zero.
    ''' </summary>
    Private Function OpenSelectedMorphICDevice(ByRef DeviceNameSerialNumber As String) As Integer
        Dim DeviceNameLength As Integer
        Dim SerialNumberLength As Integer
        Dim StatusCode As Integer = SUCCESS
        Dim DeviceName As String
        Dim SerialNumber As String

        'parse the  device name of of DeviceNamesComboBox into Device name and Serial number
        'does not do any error checking if device name or serial number is a null string
        'if CloseMorphICDevice has already been called this would be an extra few calls that do nothing
        'is it going to cause any trouble?
        If mpHandle <> 0 Then
            ' A previously opened device is closed first, so the form holds at most one handle.
            StatusCode = CloseMorphICDevice(mpHandle)
            ' The handle is cleared even when the close fails. In that case the failure code is
            ' returned and no new device is opened.
            mpHandle = 0
        End If
        If StatusCode = SUCCESS Then
            DeviceNameLength = DeviceNameSerialNumber.IndexOf("(")
            If DeviceNameLength <> -1 Then
                DeviceName = DeviceNameSerialNumber.Substring(0, DeviceNameLength)
                SerialNumberLength = DeviceNameSerialNumber.IndexOf(")")
                If SerialNumberLength <> -1 Then
                    DeviceNameLength = DeviceNameLength + 1
                    SerialNumber = DeviceNameSerialNumber.Substring(DeviceNameLength, (SerialNumberLength - DeviceNameLength))
                    ' The library writes the new handle into mpHandle through the ByRef argument.
                    StatusCode = OpenSpecifiedMorphICDevice(DeviceName, SerialNumber, mpHandle)
                End If
            End If
        End If
        Return StatusCode
    End Function

    ''' <summary>
    ''' Each selection reopens a device. After a failure the buttons keep their earlier state and
    ''' mpHandle may be zero, so Reset and Program then do nothing.
    ''' </summary>
    Private Sub DeviceNamesComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeviceNamesComboBox.SelectedIndexChanged
        Dim StatusCode As Integer = 0
        Dim ErrorMessage As String = New String(Chr(0), MAX_NUM_ERROR_MESSAGE_CHARS)
        Dim DeviceItem As Object
        Dim DeviceItemString As String
        Dim StatusCodeMessengerLanguage As String

        DeviceItem = DeviceNamesComboBox.SelectedItem
        'The following statement creates device name serial number string.
        'This is still assuming that DeviceName doesn't have any '(' or ')' the takes into consideration when
        'OpenSelectedMorphICDevice parses the string.
        DeviceItemString = DeviceItem.ToString
        If DeviceItemString <> vbNullString Then
            ' The item text is the exact "Name(Serial)" string built in
            ' PopulateDeviceNamesComboBox, so the parser's bracket rules apply to it.
            StatusCode = OpenSelectedMorphICDevice(DeviceItemString)
            If StatusCode = SUCCESS Then
                StatusDisplayLabel.Text = ""
                ProgramButton.Enabled = True
                ResetButton.Enabled = True
            End If
            If StatusCode <> SUCCESS Then
                StatusCodeMessengerLanguage = "EN"
                GetMorphICErrorCodeString(StatusCodeMessengerLanguage, StatusCode, ErrorMessage, MAX_NUM_ERROR_MESSAGE_CHARS)
                MsgBox(ErrorMessage)
            End If
        End If
    End Sub

    Private Sub ResetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        Dim StatusCode As Integer = 0
        Dim ErrorMessage As String = New String(Chr(0), MAX_NUM_ERROR_MESSAGE_CHARS)
        Dim StatusCodeMessengerLanguage As String

        ' With no open device nothing happens and, since StatusCode stays 0, no message is shown.
        If mpHandle <> 0 Then
            ' The open handle is passed to InitMorphICDevice. The result is shown in the status
            ' label, and on failure the error text is also shown.
            StatusCode = InitMorphICDevice(mpHandle)
            If StatusCode = SUCCESS Then
                StatusDisplayLabel.Text = "Reset OK"
            Else
                StatusDisplayLabel.Text = "Reset FAILED"
            End If
        End If
        If StatusCode <> SUCCESS Then
            StatusCodeMessengerLanguage = "EN"
            GetMorphICErrorCodeString(StatusCodeMessengerLanguage, StatusCode, ErrorMessage, MAX_NUM_ERROR_MESSAGE_CHARS)
            MsgBox(ErrorMessage)
        End If
    End Sub

    Private Sub ProgramButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProgramButton.Click

        Dim StatusCode As Integer = 0
        Dim ErrorMessage As String = New String(Chr(0), MAX_NUM_ERROR_MESSAGE_CHARS)
        Dim StatusCodeMessengerLanguage As String

        If mpHandle <> 0 Then

            RBFFileName = ConfigurationFileNameTextBox.Text

            ' An empty text box or the literal "*.RBF" counts as no file chosen and produces the
            ' prompt instead of a library call.
            If ((RBFFileName <> vbNullString) And (RBFFileName <> "*.RBF")) Then
                ' The path is passed unchanged, and the library reads the file from it.
                StatusCode = ProgramMorphICDevice(mpHandle, RBFFileName)
                If StatusCode = SUCCESS Then
                    StatusDisplayLabel.Text = "Programmed OK"
                Else
                    StatusDisplayLabel.Text = "Programming FAILED"
                End If
                If StatusCode <> SUCCESS Then
                    StatusCodeMessengerLanguage = "EN"
                    GetMorphICErrorCodeString(StatusCodeMessengerLanguage, StatusCode, ErrorMessage, MAX_NUM_ERROR_MESSAGE_CHARS)
                    MsgBox(ErrorMessage)
                End If
            Else
                MsgBox("Select a configuration RBF file.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes the open device when the form closes. The returned status is not checked.
    ''' </summary>
    Private Sub MainForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        'I don't know  if I want to put a call to CloseMorphICDevice here or not.
        Dim StatusCode As Integer = 0

        If mpHandle <> 0 Then
            ' mpHandle is not cleared here, since the form is closing.
            StatusCode = CloseMorphICDevice(mpHandle)
        End If
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs on load, after the constructor has filled the device list.
        Me.Text = App_Title & Version_Num
    End Sub

#End Region

End Class
