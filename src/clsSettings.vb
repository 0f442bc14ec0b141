' Holds the program's options in shared fields and reads and writes them under one registry key of
' the current user. Until Load runs, the fields keep their declared defaults; callers change the
' fields and then call Save, which writes all of them back. Booleans are stored as the strings
' True or False, while the port, window position and title choice are stored as DWORDs. The
' per-tab exclusion flags and shortcut strings live in two arrays indexed by eExclusions, with one
' registry value per tab.
Imports Microsoft.Win32

Public Class clsSettings
  Private Const cIpAddress As String = "IpAddress"
  Private Const cPortNum As String = "PortNum"
  Private Const cUseHttpJolie As String = "UseHttpJolie"
  Private Const cUseLocalIP As String = "useLocalIP"
  Private Const cMainWindowTitle As String = "MainWindowTitle"
  Private Const cExportFolder As String = "ExportFolder"
  Private Const cInstallDirectory As String = "InstallDirectory"
  Private Const cInstallVersion As String = "InstallVersion"
  Private Const cUseSummary As String = "UseSummary"
  Private Const cWsTop As String = "WsTop"
  Private Const cWsLeft As String = "WsLeft"
  Private Const cSearchImdb As String = "SearchImdb"
  Private Const cEditProfile As String = "EditProfile"
  Private Const cEditCommands As String = "EditCommands"
  Private Const cUseExclusionTag As String = "UseExclusionTag"
  Private Const cExclusionTag As String = "ExclusionTag"
  Private Const cDefaultShowSummary As String = "DefaultShowSummary"
  Private Const cCopyTitle As String = "CopyTitle"
  Private Const cExclusion As String = "Exclusion"
  Private Const cShortCut As String = "ShortCut"
  ''' <summary>
  ''' The path of the key that RegKey opens; winTags keeps its window position below it.
  ''' </summary>
  Public Shared ReadOnly cRegKey As String = $"Software\Solnovia Ixvaza\{My.Application.Info.ProductName}"
  ''' <summary>
  ''' Opened, or created when absent, once the class is first used; both Load and Save use this one
  ''' key.
  ''' </summary>
  Private Shared RegKey As RegistryKey = _
    Registry.CurrentUser.CreateSubKey(cRegKey)

  ''' <summary>
  ''' Saved as its number, so reordering these members changes the meaning of stored choices.
  ''' </summary>
  Public Enum eCopyTitle
    None = 0
    Title
    OriginalTitle
  End Enum
  ''' <summary>
  ''' One value for each tab of the main window, in tab order.
  ''' </summary>
  Public Enum eExclusions
    Overview = 0
    Cast
    Crew
    Genres
    Studios
    MediaCompanies
  End Enum
  ''' <summary>
  ''' Must equal the last eExclusions value, because the arrays below are sized from it and both
  ''' loops run from 0 to it.
  ''' </summary>
  Public Const MaxExclusion As Integer = 5

  Public Shared ExportFolder As String
  Public Shared IpAddress As String
  Public Shared PortNum As Integer
  Public Shared UseHttpJolie As Boolean
  Public Shared UseLocalIP As Boolean
  Public Shared UseSummary As Boolean
  Public Shared wsTop As Double = -1
  Public Shared wsLeft As Double = -1
  Public Shared CopyTitle As eCopyTitle
  Public Shared SearchImdb As Boolean
  Public Shared EditProfile As Boolean
  Public Shared EditCommands As String
  Public Shared UseExclusionTag As Boolean
  Public Shared ExclusionTag As String
  Public Shared DefaultShowSummary As Boolean
  ''' <summary>
  ''' Upper bound MaxExclusion gives six slots, 0 to 5, one per eExclusions value.
  ''' </summary>
  Private Shared Exclusions(MaxExclusion) As Boolean
  Private Shared ShortCuts(MaxExclusion) As String

  ''' <summary>
  ''' Indexes the array directly with the enum, so a value outside 0 to MaxExclusion throws instead
  ''' of returning False.
  ''' </summary>
  Public Shared Function GetExclusion(Exclusion As eExclusions) As Boolean
    Return Exclusions(Exclusion)
  End Function

  Public Shared Sub SetExclusion(Exclusion As eExclusions, Value As Boolean)
    Exclusions(Exclusion) = Value
  End Sub

  ''' <summary>
  ''' The keystrokes sent after Ctrl+E for a profile of that tab.
  ''' </summary>
  Public Shared Function GetShortCut(Exclusion As eExclusions) As String
    Return ShortCuts(Exclusion)
  End Function

  Public Shared Sub SetShortCut(Exclusion As eExclusions, Value As String)
    ShortCuts(Exclusion) = Value
  End Sub

  ''' <summary>
  ''' Each address of this host's name that is not IPv6 link-local overwrites sret, so the last such
  ''' address wins; the result is empty when none qualifies or the lookup fails.
  ''' </summary>
  Private Shared Function GetIpAddress() As String
    Dim sret As String = String.Empty
    Try
      For Each ip As System.Net.IPAddress In System.Net.Dns.GetHostAddresses(System.Net.Dns.GetHostName)
        If (Not (ip.IsIPv6LinkLocal)) Then
          sret = ip.ToString
        End If
      Next
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
    Return sret
  End Function

  ''' <summary>
  ''' A missing value falls back to its default; if a conversion throws, the error is shown and
  ''' every field after it keeps its current value.
  ''' </summary>
  Public Shared Sub Load()
    Try
      UseLocalIP = CType(RegKey.GetValue(cUseLocalIP, "True"), Boolean)
      UseHttpJolie = CType(RegKey.GetValue(cUseHttpJolie, "True"), Boolean)
      ' The default is a string that CInt converts; after a Save the value comes back as a DWORD
      ' integer.
      PortNum = CInt(RegKey.GetValue(cPortNum, "41415"))

      If (UseLocalIP) Then
        IpAddress = GetIpAddress()
      Else
        ' GetIpAddress runs even when an address is stored, because the default argument is
        ' evaluated before GetValue is called.
        IpAddress = RegKey.GetValue(cIpAddress, GetIpAddress()).ToString
      End If

      ExportFolder = CStr(RegKey.GetValue(cExportFolder, String.Empty))
      UseSummary = CBool(RegKey.GetValue(cUseSummary, "True"))
      ' Minus one is both the declared value and the default, so a missing value leaves -1 in
      ' place.
      wsTop = CDbl(RegKey.GetValue(cWsTop, -1))
      wsLeft = CDbl(RegKey.GetValue(cWsLeft, -1))
      SearchImdb = CBool(RegKey.GetValue(cSearchImdb, "False"))
      EditProfile = CBool(RegKey.GetValue(cEditProfile, "False"))
      EditCommands = CStr(RegKey.GetValue(cEditCommands, String.Empty))
      UseExclusionTag = CBool(RegKey.GetValue(cUseExclusionTag, "False"))
      ExclusionTag = CStr(RegKey.GetValue(cExclusionTag, String.Empty))
      DefaultShowSummary = CBool(RegKey.GetValue(cDefaultShowSummary, "False"))
      CopyTitle = CType(RegKey.GetValue(cCopyTitle, 0), eCopyTitle)
      ' Interpolating the enum gives its name, not its number, so the keys are ExclusionOverview,
      ' ShortCutOverview, ExclusionCast and so on through MediaCompanies; Save builds the same
      ' keys.
      For n As eExclusions = 0 To MaxExclusion
        Exclusions(n) = CBool(RegKey.GetValue($"{cExclusion}{n}", "False"))
        ShortCuts(n) = CStr(RegKey.GetValue($"{cShortCut}{n}", String.Empty))
      Next
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Also records the program folder and version; a failure shows the error and leaves the values
  ''' after it unwritten.
  ''' </summary>
  Public Shared Sub Save()
    Try
      RegKey.SetValue(cUseLocalIP, UseLocalIP.ToString, RegistryValueKind.String)
      RegKey.SetValue(cUseHttpJolie, UseHttpJolie.ToString, RegistryValueKind.String)
      RegKey.SetValue(cPortNum, PortNum, RegistryValueKind.DWord)
      RegKey.SetValue(cIpAddress, IpAddress, RegistryValueKind.String)
      RegKey.SetValue(cExportFolder, ExportFolder, RegistryValueKind.String)
      RegKey.SetValue(cInstallDirectory, My.Application.Info.DirectoryPath, RegistryValueKind.String)
      RegKey.SetValue(cInstallVersion, My.Application.Info.Version.ToString, RegistryValueKind.String)
      RegKey.SetValue(cUseSummary, UseSummary.ToString, RegistryValueKind.String)
      ' The Double is stored as a 32-bit DWORD, so any fraction is lost and Load reads back a
      ' whole number through CDbl.
      RegKey.SetValue(cWsTop, wsTop, RegistryValueKind.DWord)
      RegKey.SetValue(cWsLeft, wsLeft, RegistryValueKind.DWord)
      RegKey.SetValue(cSearchImdb, SearchImdb.ToString, RegistryValueKind.String)
      RegKey.SetValue(cEditProfile, EditProfile.ToString, RegistryValueKind.String)
      RegKey.SetValue(cEditCommands, EditCommands, RegistryValueKind.String)
      RegKey.SetValue(cUseExclusionTag, UseExclusionTag.ToString, RegistryValueKind.String)
      RegKey.SetValue(cExclusionTag, ExclusionTag, RegistryValueKind.String)
      RegKey.SetValue(cDefaultShowSummary, DefaultShowSummary.ToString, RegistryValueKind.String)
      RegKey.SetValue(cCopyTitle, CopyTitle, RegistryValueKind.DWord)
      For n As eExclusions = 0 To MaxExclusion
        RegKey.SetValue($"{cExclusion}{n}", Exclusions(n).ToString, RegistryValueKind.String)
        RegKey.SetValue($"{cShortCut}{n}", ShortCuts(n), RegistryValueKind.String)
      Next
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
  End Sub
End Class
