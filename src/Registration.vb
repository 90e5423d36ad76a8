Imports System.Text
Imports System.IO
Imports System.Configuration
Imports System.Management
Imports System.Security.Cryptography
Imports ExcelDna.Integration
Imports ExcelDna.Integration.XlCall
Imports ExcelDna.Logging

''' <summary>
''' Manages the add-in's licence. It builds a text identification of the machine from WMI hardware
''' values, screen, operating system and user details, hashes it with MD5 into a dash-grouped
''' product key, and stores the key, the licence type and the partial hashes as tools on a hidden
''' Excel toolbar. RegisterMachine does one of three things: it writes an XOR-encoded identification
''' file for a new user, accepts a demo key, or checks an entered key against the hash of this
''' machine and rewrites the toolbar. MELDANIA_CheckLicence reads the toolbar back and sets the
''' shared ProductKeyLicence and NbKeyOK fields.
''' </summary>
Module Registration
    'V4
    Private MachineId, ProductKey, ProductKeyHW, ProductKeySW, ProductKeyUser, ProductKeyScreen As String
    ''' <summary>
    ''' Current licence type; it falls back to FREE when the stored type is not recognised or no
    ''' partial hash matches.
    ''' </summary>
    Friend ProductKeyLicence As String = "FREE"
    Private ProductKeySplit() As String
    ''' <summary>
    ''' Count (0 to 3) of partial machine hashes (HW, SW, USER) that match the toolbar; 3 is a full
    ''' match and is also forced for the demo key.
    ''' </summary>
    Friend NbKeyOK As Integer = 0

    'DEMO Special Licence
    Private DemoValidityDate As Date = DateValue("June 30, 2015")
    ''' <summary>
    ''' Entering exactly this key in RegisterMachine grants DEMO for the current session, as long as
    ''' the date check against DemoValidityDate passes.
    ''' </summary>
    Private DemoValidityKey As String = "4C14-1456-171C-EA92-DF53-5893-20DC-DA9D"


    '=================================================================================================================================================
    '                                                     CHECK LICENCE PRIVATE FUNCTIONS 
    '=================================================================================================================================================
    Public Sub MELDANIA_CheckLicence()
        ' Re-reads the stored registration and recomputes the licence state; RegisterMachine calls
        ' it after each change so the in-memory fields match the toolbar.
        Try
            'Read XLToolbar values

            ProductKey = Excel(xlfGetTool, 2, "MELDANIAToolbar", 1)
            ' Tool positions 1 to 6 hold, in order, the product key, the licence type and the HW,
            ' SW, USER and SCREEN hashes that RegisterMachine writes.
            ProductKeyLicence = Excel(xlfGetTool, 2, "MELDANIAToolbar", 2)
            ProductKeyHW = Excel(xlfGetTool, 2, "MELDANIAToolbar", 3)
            ProductKeySW = Excel(xlfGetTool, 2, "MELDANIAToolbar", 4)
            ProductKeyUser = Excel(xlfGetTool, 2, "MELDANIAToolbar", 5)
            ProductKeyScreen = Excel(xlfGetTool, 2, "MELDANIAToolbar", 6)

            'Invalid License type
            If Not ProductKeyLicence = "STANDARD" And Not ProductKeyLicence = "PREMIUM" And
            Not ProductKeyLicence = "DEMO" Then ProductKeyLicence = "FREE" 'No Valid license type


            ' Each of the three partial identifications is rehashed on this machine and compared
            ' with its stored hash, so a change in one area, such as a new OS version, still
            ' leaves 2 matches.
            NbKeyOK = 0
            If GenerateHashCode(GenerateMachineIdentification("HW")) = ProductKeyHW Then NbKeyOK += 1
            If GenerateHashCode(GenerateMachineIdentification("SW")) = ProductKeySW Then NbKeyOK += 1
            If GenerateHashCode(GenerateMachineIdentification("USER")) = ProductKeyUser Then NbKeyOK += 1

            ' Three or two matches keep the licence unchanged, one match keeps it but warns that
            ' the configuration changed, and zero matches drops it to FREE.
            Select Case NbKeyOK
                Case 3
                Case 2
                Case 1
                    Msgbox("MELDANIA : Your computer configuration has changed." & vbCr & _
                " Please, contact us to change your registration settings", vbInformation, " MELDANIA")
                    WriteToTempLog("Computer configuration change detected")
                Case Else
                    ProductKeyLicence = "FREE"
            End Select

            Exit Sub

        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
            Exit Sub
        Finally
            ' Runs on both normal exit and error, so every check leaves a log entry.
            WriteToTempLog("Check Private MELDANIA functions at init")
        End Try
    End Sub

    '=================================================================================================================================================
    '                                                     REGISTER MELDANIA Public Macro  
    '=================================================================================================================================================

    Public Sub RegisterMachine()

        'Description : This function creates the registration request or registers the Product Key and License Type
        '              The machine identification is encrypted and stored in the ( Documents\ License.dat ) file, to be used for registration
        '
        '  "REGISTER <license>"        --> to create the License.dat file
        '  "RESET SoftwareProductKey"  --> to delete Software PK
        '  "RESET UserProductKey"      --> to delete USER PK
        '  "RESET AllProductKey"       --> to delete ALL PK
        '  "RESET Exception"           --> Will first Generate an Error for Exception Handling Display test

        'Check if product key Exist in the toolbar
        Dim ProductKeyTemp = Excel(xlfGetTool, 2, "MELDANIAToolbar", 1)
        Try

            ' The prompt starts from the key already on the toolbar, or from an empty default when
            ' reading it gives an Excel error, for example before any registration.
            If TypeOf ProductKeyTemp Is ExcelError Then ProductKeyTemp = ""

            ProductKey = InputBox(" Enter your Product Key: ", "MELDANIA Registration", ProductKeyTemp)
            ' Cancelling the InputBox also returns an empty string, so a cancel ends the procedure
            ' here.
            If ProductKey = "" Then Exit Sub
            ' The first word selects a command (RESET or REGISTER); other input goes on to the
            ' demo-key and product-key checks.
            ProductKeySplit = ProductKey.Split(" "c)


            ' RESET removes the software or user hash tool, or the whole toolbar, so the next
            ' check counts fewer matches; it then shows every stored value for inspection.
            If ProductKeySplit(0).ToUpper = "RESET" Then
                If ProductKeySplit(1).ToUpper = "SOFTWAREPRODUCTKEY" Then Excel(xlcDeleteTool, "MELDANIAToolbar", 4)
                If ProductKeySplit(1).ToUpper = "USERPRODUCTKEY" Then Excel(xlcDeleteTool, "MELDANIAToolbar", 5)
                If ProductKeySplit(1).ToUpper = "ALLPRODUCTKEY" Then Excel(xlfDeleteToolbar, "MELDANIAToolbar")
                If ProductKeySplit(1).ToUpper = "EXCEPTION" Then GenerateException()

                'Refresh License Info and Exit
                MELDANIA_CheckLicence()
                MsgBox("NbKey:" & NbKeyOK & vbCr & _
                       "License " & ProductKeyLicence & vbCr & _
                       "ProductKey " & ProductKey & vbCr & _
                       "ProductKeyHW " & ProductKeyHW & vbCr & _
                       "ProductKeySW " & ProductKeySW & vbCr & _
                       "ProductKeyUSER " & ProductKeyUser & vbCr & _
                       "ProductKeySCREEN " & ProductKeyScreen & vbCr)
                Exit Sub
            End If

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' Demo Licence: special key, valid until the demo validity date
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            If ProductKey = DemoValidityKey And Excel(xlfNow) <= DemoValidityDate.ToOADate Then
                ' The demo key is accepted only while Excel's current date serial is not later
                ' than the demo date's OLE date. It sets DEMO and a full match in memory only and
                ' writes nothing to the toolbar, so the next MELDANIA_CheckLicence replaces it
                ' with the stored state.
                MsgBox("Special Demo licence (Re-enter at each Excel start)" & vbCr &
                        "Valid until " & DemoValidityDate.ToLongDateString)
                ProductKeyLicence = "DEMO"
                NbKeyOK = 3
                Call XL.CalculateFull()
                Exit Sub

            End If


            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' Check Product Key Request (new users need) 
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ProductKeySplit = ProductKey.Split(" "c)
            If ProductKeySplit(0).ToUpper = "REGISTER" Then
                If ProductKeySplit.Length < 2 Then
                    ' A REGISTER with no licence word stops here, before any file is written.
                    MsgBox("Error: Missing arguments" & vbCr & "Usage: Register <license>", vbInformation, "  MELDANIA")
                    Exit Sub
                End If
                ' The uppercased licence type must be set before the identification is built,
                ' because the All identification embeds ProductKeyLicence in each block; that text
                ' then goes to License.dat for the user to send.
                ProductKeyLicence = ProductKeySplit(1).ToUpper
                MsgBox("Email us the license file in your 'Documents' folder: " & vbCr & "( " &
                        WriteDatFile(GenerateMachineIdentification("All")) & ")")
                WriteToTempLog("  License.Dat file created")
                Exit Sub
            End If

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' Check Product Key : register or reset cases 
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ProductKeyLicence = InputBox(" Enter your License Type (STANDARD or PREMIUM): ", "MELDANIA Registration", "FREE")
            ' The All identification includes the licence type just entered, so the same machine
            ' expects different keys for STANDARD and PREMIUM; the key must equal the MD5 hash of
            ' this whole text.
            MachineId = GenerateMachineIdentification("All")

            'Check other values because could be different even if the machine Id is right
            If GenerateHashCode(MachineId) <> ProductKey Then
                MsgBox("Invalid Product Key or License Type" & vbCr & vbCr &
                "If you changed Hardware, Software, User Name then : " & vbCr &
                " Restart registration process and contact us", vbInformation)
                MELDANIA_CheckLicence()
            Else
                'Write All Product Key in the toolbar


                'Register the partial machine identifications for further checks
                ProductKeyHW = GenerateHashCode(GenerateMachineIdentification("HW"))
                ' Partial hashes use single-area identifications, which leave out the licence
                ' line, so later checks hold whatever the licence type is.
                ProductKeySW = GenerateHashCode(GenerateMachineIdentification("SW"))
                ProductKeyUser = GenerateHashCode(GenerateMachineIdentification("USER"))
                ProductKeyScreen = GenerateHashCode(GenerateMachineIdentification("SCREEN"))

                ' The order of these rows fixes the tool positions 1 to 6 that
                ' MELDANIA_CheckLicence reads back.
                Dim ProductKey2(,) = {{1, ProductKey}, {2, ProductKeyLicence}, {2, ProductKeyHW}, {2, ProductKeySW},
                                  {2, ProductKeyUser}, {2, ProductKeyScreen}}

                'Remove old XLToolbar before to insert a new toolbar
                Excel(xlfDeleteToolbar, "MELDANIAToolbar")

                'Add new XLToolbar and insert informations
                Excel(xlfAddToolbar, "MELDANIAToolbar")

                Excel(xlcAddTool, "MELDANIAToolbar", 1, ProductKey2)
                ' The toolbar is kept hidden because it serves as storage for the registration
                ' values.
                Excel(xlcShowToolbar, "MELDANIAToolbar", False)

                ' Reading the values back confirms they were stored; success is reported only when
                ' all three partial hashes then match.
                MELDANIA_CheckLicence()

                If NbKeyOK = 3 Then
                    MsgBox("Registration Done Successfully" & vbCr & "  Product Key : " & Excel(xlfGetTool, 2, "MELDANIAToolbar", 1) & vbCr &
                    "  License type : " & ProductKeyLicence)
                Else
                    MsgBox("Error In registration" & vbCr & "Try again and contact us", vbInformation, " MELDANIA")
                End If
                WriteToTempLog("Registration done with success")

            End If

        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
        End Try
    End Sub

    'Basic Text XOR encryption function
    Private Function XOREncDec(textToEncrypt As String, key As Integer) As String

        ' XOR with the same key is its own inverse, so this one function both encodes and decodes:
        ' with key 123, 'A' (65) becomes 58 (':') and 58 becomes 65 again.
        Dim sb As New StringBuilder(textToEncrypt)
        Dim output As New StringBuilder(textToEncrypt.Length)

        ' Process one char at a time.
        For i As Integer = 0 To textToEncrypt.Length - 1
            output.Append(Chr(Asc(sb(i)) Xor key))

        Next

        Return output.ToString
    End Function

    'Create and application data (Dat) file containing encrypted user data => User send this file to us
    Private Function WriteDatFile(ByVal TextToWrite As String) As String
        ' Writes License.dat in the user's Documents folder, replacing any existing file, and
        ' returns its path, or an empty string on error; closing the writer in Finally also closes
        ' the underlying stream.
        Dim Output As BinaryWriter = Nothing
        Try
            Dim myFolder As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            Dim myFile As String = myFolder & "\License.dat"

            'Create a writer object that is used to write dat file
            Dim oStream As New FileStream(myFile, FileMode.Create, FileAccess.ReadWrite)
            Output = New BinaryWriter(oStream)

            'Encrypt Data
            TextToWrite = XOREncDec(TextToWrite, 123)
            ' BinaryWriter.Write(String) stores a length prefix before the text, and
            ' BinaryReader.ReadString in GenerateProductKey relies on it to read the text back.
            Output.Write(TextToWrite)

            Return (myFile)
        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
            Return ("")
        Finally
            'End of file
            If Output IsNot Nothing Then Output.Close()
        End Try
    End Function


    ''' <summary>
    ''' Builds a readable identification for one area (HW, SCREEN, SW, USER or LIC) or for All; each
    ''' selected area adds its own numbered lines and unselected areas stay empty. On Error Resume
    ''' Next skips any WMI statement that fails, so a missing property just leaves out that line.
    ''' </summary>
    Private Function GenerateMachineIdentification(ByVal IdType As String) As String
        'Choose the best combo of parameters
        Dim i As Integer
        ' Indices into GetParam: 5 selects the BIOS serial number and 10 the baseboard serial
        ' number.
        Dim ParamDef As Integer() = {5, 10} 'Default Values


        Dim GetParam As String(,) = {
                     {"Win32_Processor", "ProcessorID"},
                    {"Win32_Processor", "Name"},
                    {"Win32_Processor", "Manufacturer"},
                    {"Win32_BIOS", "Manufacturer"},
                    {"Win32_BIOS", "SMBIOSBIOSVersion"},
                    {"Win32_BIOS", "SerialNumber"},
                    {"Win32_BIOS", "Version"},
                    {"Win32_BaseBoard", "Model"},
                    {"Win32_BaseBoard", "Manufacturer"},
                    {"Win32_BaseBoard", "Name"},
                    {"Win32_BaseBoard", "SerialNumber"},
                     {"Win32_VideoController", "DriverVersion"},
                   {"Win32_VideoController", "Name"},
                    {"Win32_DiskDrive", "Model"},
                    {"Win32_DiskDrive", "InterfaceType"},
                    {"Win32_PhysicalMedia", "SerialNumber"},
                    {"Win32_NetworkAdapterConfiguration", "MAC.ADRESS"}
                     }

        Dim ParamWMO, ParamScreen, ParamSw, ParamUser, ParamLic As String
        ParamWMO = ""
        ParamScreen = ""
        ParamSw = ""
        ParamUser = ""
        ParamLic = ""

        If IdType = "All" Or IdType = "LIC" Then ParamLic = "0. LICENCE_TYPE :" & vbTab & ProductKeyLicence & vbCr

        'Hardware Identification by WMO
        On Error Resume Next
        If IdType = "All" Or IdType = "HW" Then



            For Each i In ParamDef
                Dim WmiSearch As New ManagementObjectSearcher("SELECT * FROM " & GetParam(i, 0))
                Dim WmiInfo As ManagementObject

                For Each WmiInfo In WmiSearch.Get()
                    ' Each WMI instance returned adds one line, e.g. '5. Win32_BIOS_SerialNumber :
                    ' <value>'.
                    ParamWMO = ParamWMO & i & ". " & GetParam(i, 0) & "_" & GetParam(i, 1) & " : " & WmiInfo(GetParam(i, 1)).ToString + vbCr
                Next

                ' If a query has added nothing so far, screen depth and size are used instead, so
                ' the HW block is not empty; once ParamWMO has text, later queries just append to
                ' it.
                If ParamWMO = "" Then
                    ParamWMO = "1. SCREEN_BitPerPixel : " & vbTab & My.Computer.Screen.BitsPerPixel.ToString & vbCr &
                        "2. SCREEN_Size : " & vbTab & vbTab & My.Computer.Screen.Bounds.Size.ToString & vbCr
                End If
            Next
        End If

        'SCREEN
        If IdType = "All" Or IdType = "SCREEN" Then
            ParamScreen = "20. SCREEN_BitPerPixel : " & vbTab & My.Computer.Screen.BitsPerPixel.ToString & vbCr &
                        "21. SCREEN_Size : " & vbTab & vbTab & My.Computer.Screen.Bounds.Size.ToString & vbCr
        End If

        'Software Information
        If IdType = "All" Or IdType = "SW" Then
            ParamSw = "30. SW_Platform : " & vbTab & vbTab & My.Computer.Info.OSPlatform.ToString & vbCr &
                     "31. SW_FullName : " & vbTab & vbTab & My.Computer.Info.OSFullName.ToString & vbCr &
                     "32. SW_Version : " & vbTab & vbTab & My.Computer.Info.OSVersion.ToString & vbCr
        End If

        'USER / MACHINE name
        If IdType = "All" Or IdType = "USER" Then
            ParamUser = "40. USER_Name : " & vbTab & vbTab & Environment.UserName.ToString & vbCr &
                     "41. USER_DomainName : " & vbTab & Environment.UserDomainName.ToString & vbCr &
                     "42. USER_MachineName : " & vbTab & Environment.MachineName.ToString & vbCr
        End If

        ' Blocks are joined as HW, SW and USER, each followed by the licence line (present only
        ' for All or LIC) and a ###### separator; for USER the text is therefore '######',
        ' '######', the three user lines, then '######'.
        Return (ParamWMO & ParamLic & "######" & vbCr & ParamSw & ParamLic & "######" & vbCr & ParamUser & ParamLic & "######")

    End Function


    ''' <summary>
    ''' Turns an identification into a product key. The ASCII bytes are hashed with MD5, and the 16
    ''' bytes are written as uppercase hex, two characters each, with a dash after every second
    ''' byte. This gives 8 groups of 4 characters, 39 characters in all. Characters outside ASCII
    ''' become '?' before hashing, and an empty string is returned if hashing fails.
    ''' </summary>
    Private Function GenerateHashCode(ByVal MachineId As String) As String

        'Encrypt Communication User / Excel add-in
        '-----------------------------------------
        'Create a new instance of the MD5CryptoServiceProvider class to generate a hash value
        Dim md5Hasher As New MD5CryptoServiceProvider
        Dim encoding As New ASCIIEncoding

        'Compute the hash value from the source, convert the source into byte array
        Dim myByte() As Byte = encoding.GetBytes(MachineId)
        Dim i As Integer
        Dim HashString, HashStringHex As String

        HashString = ""
        HashStringHex = ""

        'Generate Hash
        Try
            'Hash the machine identification
            myByte = md5Hasher.ComputeHash(myByte)

            For i = 0 To myByte.Length - 1
                ' Because of i > 0 And i Mod 2 = 0, a dash goes before bytes 2, 4, and so on up to
                ' 14, which makes 7 dashes.
                If i > 0 And i Mod 2 = 0 Then HashStringHex = HashStringHex & "-"
                HashStringHex = HashStringHex & Format(myByte.GetValue(i), "X2")
            Next

            'Return result
            GenerateHashCode = HashStringHex.ToString()

        Catch ex As Exception
            ErrorDisplay(Err.Number, ex)
            GenerateHashCode = ""
        End Try

        Return GenerateHashCode
    End Function


    ''' <summary>
    ''' Reverses WriteDatFile on a License.dat in Documents. It reads the length-prefixed string,
    ''' XOR-decodes it with the same key 123, shows the identification and logs its hash. That hash
    ''' is the product key RegisterMachine accepts for that machine when the same licence type is
    ''' entered.
    ''' </summary>
    Private Sub GenerateProductKey()
        ' Read Productkey crypted file and decrypt
        Dim ProductKey As String
        Dim myFolder As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Dim iStream As FileStream = New FileStream(myFolder & "\License.dat", FileMode.Open)
        Dim iData As BinaryReader = New BinaryReader(iStream)

        ProductKey = iData.ReadString()

        'Decrypt Licence.dat Data
        ProductKey = XOREncDec(ProductKey, 123)
        MsgBox("Product key generated with this licence.dat: " & vbCr & vbCr & ProductKey)
        LogDisplay.WriteLine(GenerateHashCode(ProductKey))

        iStream.Close()
    End Sub


End Module
