Imports System.Net

Public Class clsUpdate
  Private Shared dict As Dictionary(Of String, String)
  Private Const VersionFile As String = "http://versions.example/Versions.txt"

  Public Shared Function CheckUpdate(ProgName As String, CurrentVersion As String) As String
    'Default is to return an empty string meaning:
    ' - the version file could not be read, or
    ' - the current version is the latest, or
    ' - no version is available
    ' The return value is the available version if there
    ' is a new version available
    Try
      ' Only checks that some network interface is up, not that the server can be reached.
      If NetworkInformation.NetworkInterface.GetIsNetworkAvailable() = False Then
        Return String.Empty
      End If
      'Build the dictionary if successfull
      If BuildDictionary() = False Then
        Return String.Empty
      End If
      'Check if the requested program name exists in the version
      If dict.ContainsKey(ProgName) = False Then
        Return String.Empty
      End If
      'Check if the current version is equal to the version
      'found in the version table
      If dict(ProgName) = CurrentVersion Then
        Return String.Empty
      End If
      'Store the version found in the version table
      Dim NewVersion As String = dict(ProgName)
      'Check if there is really a new version
      If NewExists(ProgName, CurrentVersion) = False Then
        Return String.Empty
      End If
      Return NewVersion
    Catch ex As Exception
      clsError.ShowError(ex)
      Return String.Empty
    End Try
  End Function

  Public Shared Function CheckUpdate(assembly As Reflection.Assembly) As String
    Dim FullName As String = assembly.FullName
    'FullName is of the form
    'ProfilerMissing, Version=2.2.0.0, Culture=neutral, PublicKeyToken=null
    Dim sa As String() = FullName.Split(","c)
    Dim ProgName As String = sa(0)
    sa = sa(1).Split("="c)(1).Split("."c)
    'We don´t need the revision (last part)
    Dim CurrentVersion As String = String.Join(".", sa(0), sa(1), sa(2))
    Return CheckUpdate(ProgName, CurrentVersion)
  End Function

  Public Shared Function CheckUpdate() As String
    Dim v As Version = My.Application.Info.Version
    Dim CurrentVersion As String = $"{v.Major}.{v.Minor}.{v.Build}"
    v = Nothing
    Return CheckUpdate(My.Application.Info.ProductName, CurrentVersion)
  End Function

  Private Shared Function BuildDictionary() As Boolean
    Dim res As Boolean = False
    Try
      ' Rebuilt on every check, so each call downloads the file again.
      dict = New Dictionary(Of String, String)
      Dim MyClient As New WebClient
      Dim Stream As IO.Stream
      Dim Reader As IO.StreamReader
      'A try/catch is needed here as Network.IsAvailable
      'will return True even if there is no Internet
      'connection
      Try
        MyClient.Headers.Add("User-Agent: Other")
        Stream = MyClient.OpenRead(VersionFile)
      Catch ex As Exception
        ' Any failure to open the file returns False without a message.
        Return False
      End Try
      Reader = New IO.StreamReader(Stream)
      While Reader.Peek >= 0
        ' Split with no argument splits on whitespace. A line counts only with exactly two parts,
        ' name and version, so double spaces or extra fields skip it.
        Dim sa() As String = Reader.ReadLine.Split
        If sa.Count = 2 Then
          ' A duplicate name makes Add throw. The error is shown, and the result reflects only the
          ' lines read before it.
          dict.Add(Key:=sa(0), Value:=sa(1))
          res = True
        End If
      End While
      Reader.Close()
      MyClient.Dispose()
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
    ' True only when at least one line was accepted.
    Return res
  End Function

  Private Shared Function NewExists(ProgName As String, CurrentVersion As String) As Boolean
    Try
      ' Both versions need at least three numeric parts. Otherwise the error is shown and False is
      ' returned.
      Dim CurrentVer() As String = CurrentVersion.Split(".")
      Dim AvailVer() As String = dict(ProgName).Split(".")
      'Note, the revision (last digit) is skipped
      'Is the Major number of the current version higher
      'than the major version of the avail version?
      If CInt(CurrentVer(0)) > CInt(AvailVer(0)) Then
        Return False
      End If
      'Is the Major number of the current version lower
      'than the major version of the avail version?
      If CInt(CurrentVer(0)) < CInt(AvailVer(0)) Then
        Return True
      End If
      'The major version is equal
      'Is the minor version of the current version higher
      'than the minor version of the avail version?
      If CInt(CurrentVer(1)) > CInt(AvailVer(1)) Then
        Return False
      End If
      'Is the minor number of the current version lower
      'than the minor version of the avail version?
      If CInt(CurrentVer(1)) < CInt(AvailVer(1)) Then
        Return True
      End If
      'The minor version is also equal
      'Is the build number of the current version higher
      'than the build number of the avail version?
      If CInt(CurrentVer(2)) > CInt(AvailVer(2)) Then
        Return False
      End If
      'Is the build number of the current version lower
      'than the build number of the avail version?
      If CInt(CurrentVer(2)) < CInt(AvailVer(2)) Then
        Return True
      End If
    Catch ex As Exception
      clsError.ShowError(ex)
    End Try
    ' Reached when all three parts are equal. A fourth part is never compared.
    Return False
  End Function

End Class
