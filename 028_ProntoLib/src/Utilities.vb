''' <summary>
''' Gathers device-wide helpers for Pronto code: fixed folder paths, kernel debug output, integer
''' checking, license verification, an append-only log and backup or restore of PIM databases. The
''' folder properties create their folder whenever it is missing on read, and setting UserDirectory
''' moves both the user and license folders. VerifyLicense checks LicenseInfo.Exists before the
''' native call, so it returns False without calling the native check when the product ID is empty
''' or the license file is absent. WriteLog appends to a file under the user folder, stamped by the
''' clock's local time.
''' </summary>
Public Class Utilities

  Private Const CARD_DIR As String = "\Storage Card"
  Private Const PRONTO_DIR As String = "\Pronto"

  Private Declare Ansi Function LHVerifyLicense Lib "NativeHelpers" (ByVal productID As String, ByVal licFile As String) As Integer

  Private Shared USER_DIR As String = "\Pronto\User"
  Private Shared LICENSE_DIR As String = USER_DIR & "\Licenses"
  ''' <summary>
  ''' Computed once when the class is first used, through the UserDirectory getter, so it creates
  ''' the default user folder then; a later UserDirectory assignment does not move the log file.
  ''' </summary>
  Private Shared fname As String = UserDirectory & "\AppsLog.txt"

  Public Shared ReadOnly Property ProntoDirectory() As String
    Get
      If Not System.IO.Directory.Exists(PRONTO_DIR) Then
        System.IO.Directory.CreateDirectory(PRONTO_DIR)
      End If
      Return PRONTO_DIR
    End Get
  End Property

  Public Shared ReadOnly Property StorageCardDirectory() As String
    Get
      Return CARD_DIR
    End Get
  End Property

  Public Shared Property UserDirectory() As String
    Get
      If Not System.IO.Directory.Exists(USER_DIR) Then
        System.IO.Directory.CreateDirectory(USER_DIR)
      End If
      Return USER_DIR
    End Get
    Set(ByVal value As String)
      USER_DIR = value
      ' The license folder always follows the user folder, so "\Data" gives "\Data\Licenses".
      LICENSE_DIR = USER_DIR & "\Licenses"
      If Not System.IO.Directory.Exists(USER_DIR) Then
        System.IO.Directory.CreateDirectory(USER_DIR)
      End If
      If Not System.IO.Directory.Exists(LICENSE_DIR) Then
        System.IO.Directory.CreateDirectory(LICENSE_DIR)
      End If
    End Set

  End Property

  Public Shared ReadOnly Property LicensesDirectory() As String
    Get
      If Not System.IO.Directory.Exists(LICENSE_DIR) Then
        System.IO.Directory.CreateDirectory(LICENSE_DIR)
      End If
      Return LICENSE_DIR
    End Get
  End Property

  Public Shared Sub DbgWrite(ByVal value As String)
    ' The text goes to a printf-style format argument, so each "%" is doubled to print literally:
    ' "50%" is sent as "50%%".
    NativeMethods.NKDbgPrintfW(value.Replace("%", "%%"))
  End Sub

  Public Shared Sub DbgWriteLine(ByVal value As String)
    NativeMethods.NKDbgPrintfW((value + vbCrLf).Replace("%", "%%"))
  End Sub

  ''' <summary>
  ''' Only conversion success matters and the value is discarded; a Nothing string converts to 0, so
  ''' it returns True.
  ''' </summary>
  Public Shared Function IntTryParse(ByVal paramater As String) As Boolean
    Try
      Dim tryInt As Integer = System.Convert.ToInt32(paramater)
      Return True
    Catch Ex As System.Exception
      Return False
    End Try
  End Function

  Public Shared Function VerifyLicense(ByVal Info As LicenseInfo) As Boolean
    ' No license information means nothing has to be checked, so the call counts as licensed.
    If Info Is Nothing Then
      Return True
    End If

    Dim ok As Boolean = False
    If Info.Exists() Then
      ' The native check reports a valid license with any nonzero result.
      ok = (LHVerifyLicense(Info.ProductID, Info.LicenseFile) <> 0)
    End If
    Return ok
  End Function

  Public Class LicenseInfo
    Private licFile As String = ""
    Private pid As String = ""

    Public Property LicenseFile() As String
      Get
        Return licFile
      End Get
      Set(ByVal value As String)
        licFile = value
      End Set
    End Property

    Public Property ProductID() As String
      Get
        Return pid
      End Get
      Set(ByVal value As String)
        pid = value
      End Set
    End Property

    Public Function Exists() As Boolean
      If (String.IsNullOrEmpty(pid) OrElse Not System.IO.File.Exists(licFile)) Then
        Return False
      End If

      Return True
    End Function
  End Class

  Public Shared Sub WriteLog(ByVal msg As String, ByVal context As String)
    If String.IsNullOrEmpty(msg) Then
      Exit Sub
    End If
    Try
      ' Append mode creates the file when missing and writes after any existing content.
      Dim writeFile As New System.IO.FileStream(fname, System.IO.FileMode.Append)
      Dim write As New System.IO.StreamWriter(writeFile, System.Text.Encoding.Default)
      Dim time As DateTime = Clock.LocalTime
      Dim sb As New System.Text.StringBuilder()
      sb.Append(context)
      sb.Append(" - ")
      sb.Append(Clock.DateToString("en-US", time))
      sb.Append(" ")
      sb.Append(msg)
      sb.Append(vbNewLine)
      write.Write(sb.ToString().ToCharArray)
      write.Close()
      writeFile.Close()
    Catch ex As Exception
      'If something bad happens here, don't throw the exc
      Dim exc As Exception = ex
    End Try
  End Sub

  ''' <summary>The object store's PIM databases (calendar, contacts, notes).</summary>
  Public Enum DBID
    ''' <summary>
    ''' The member names themselves are passed as database names through ToString, so renaming a
    ''' member changes which database is backed up or restored.
    ''' </summary>
    DB_POutlookCalendar
    DB_Contacts
    DB_POutlookNotes
  End Enum

  ''' <summary>Writes the database into the database volume file (created when missing; other databases in it are kept).</summary>
  Public Sub BackupDatabaseByID(ByVal id As DBID, ByVal volumeFile As String)
    ' An instance method, so callers need a Utilities object even though the work goes through the
    ' shared object store.
    ProntoDevice.ObjectStore.Backup(id.ToString(), volumeFile)
  End Sub

  ''' <summary>Replaces the database by the one the volume file holds; False when the file holds none.</summary>
  Public Function RestoreDatabaseByID(ByVal id As DBID, ByVal volumeFile As String) As Boolean
    Return ProntoDevice.ObjectStore.Restore(id.ToString(), volumeFile)
  End Function

  ''' <summary>Stops an ActiveSync connection before the databases are replaced; none runs on the device stand-in.</summary>
  Public Shared Sub StopActiveSync()
  End Sub

End Class
