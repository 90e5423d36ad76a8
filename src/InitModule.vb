' Holds the add-in's shared state, set when the module first initializes. This includes the Excel
' Application object, this add-in's file path, version strings from the executing assembly, log
' paths in the temp folder, free-version limits and messages, and an Email value from the
' application config. Other modules read XL and these fields directly.
Imports ExcelDna.Integration
Imports System.Configuration

Module InitModule
    Public XL As Object = ExcelDnaUtil.Application


    Friend CheckNameAreHidden As Boolean = True

    '!!!WARNING!!! Cannot use Excel data, property, method in AutoClose  

    Friend ActiveWorkbookName As String 'store the active workbook to check if changed

    ''' <summary>
    ''' xlGetName gives the full path of the loaded add-in file.
    ''' </summary>
    Friend AddInFullFileName As String = XlCall.Excel(XlCall.xlGetName)
    Friend ViewFullScreen As Boolean = False 'Boolean to manage full screen display


    '========================================================================
    'VERSION AND VERSION RELATED VARIABLES

    Friend WarningMessageId As String

    Friend VersionMajor As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Major
    Friend VersionMinor As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Minor
    Friend VersionBuild As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Build
    Friend VersionRevision As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Revision

    Friend DLLversion As String = VersionMajor & "." & VersionMinor & "." & VersionBuild
    Friend TargetCell As ExcelReference


    'ERROR HANDLING PARAMETER
    Friend ErrorFile As String = System.IO.Path.GetTempPath & "MELDANIA.log"
    ''' <summary>
    ''' GetTempPath ends with a separator, so plain concatenation forms a full file path.
    ''' </summary>
    Friend ErrorTempFile As String = System.IO.Path.GetTempPath & "MELDANIA_temp.log"
    '========================================================================
    Friend MaxElementAllowed As Integer = 20
    ''' <summary>
    ''' Built once from MaxElementAllowed at initialization, so changing that field later leaves the
    ''' message still reading 20.
    ''' </summary>
    Friend MaxElementMessage As String = "Your version is limited to " & CStr(MaxElementAllowed) & " objects" & vbCr & "Delete objects or Register your product"
    Friend LicenceLimitMessage As String = "Only Available in Paid Version" & vbCr & vbCr & "Register your product"
    ''' <summary>
    ''' Nothing when the config has no Email key.
    ''' </summary>
    Friend ConfigEmail As String = ConfigurationManager.AppSettings("Email")
End Module
