' Decides whether the current domain and machine are licensed. It reads a license file, decrypts
' its text and splits it on the $ separator into six fields: domain, machine, year, month, day and
' a multi-domain flag. GetLicense and TestOtherLicenseFile both build a fresh instance and copy in
' the current domain, machine and file path before calling m_setVars, because every check reads
' those three fields. m_setVars starts from licensed, and each failed check clears that flag,
' while expiry and near-expiry are kept as separate flags. Refresh reruns the same checks on an
' existing instance.
Imports System
Imports System.IO
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Runtime.InteropServices


Public Class License

    ''' <summary>
    ''' These are shared events, so a handler attached here hears every License instance, not only
    ''' the one that raised the event.
    ''' </summary>
    Public Shared Event ValidLicenseFound As ValidLicenseFoundHandler
    Public Shared Event DemoMode As DemoModeHandler

    ''' <summary>
    ''' Field separator in the decrypted license text; turned into a character array, it gives the
    ''' single $ delimiter for Split.
    ''' </summary>
    Private Const SEP As String = "$"

    Private m_currentDomainName As String
    Private m_currentMachineName As String

    ''' <summary>
    ''' Holds the readable field report built by m_getDecryptionInfoPretty, one field per line; it
    ''' stays Nothing while no file has been read.
    ''' </summary>
    Private m_licArgList As String
    Private m_licensedDomainName As String
    Private m_licensedMachineName As String
    ''' <summary>
    ''' Set only when the license has fewer than five days left; otherwise it keeps its previous
    ''' value, which is the default Date on a new instance.
    ''' </summary>
    Private m_dtExpiration As Date

    Private m_pathToLicFile As String

    Private m_isExpired As Boolean
    Private m_isCloseToExpire As Boolean
    Private m_isDemoMode As Boolean
    Private m_isFileNotFound As Boolean
    Private m_isLicensed As Boolean
    Private m_isMultiDomain As Boolean

    Public ReadOnly Property LicenseArgumentList() As String
        Get
            Return m_licArgList
        End Get
    End Property

    Public ReadOnly Property IsExpired() As Boolean
        Get
            Return m_isExpired
        End Get
    End Property

    Public ReadOnly Property IsCloseToExpire() As Boolean
        Get
            Return m_isCloseToExpire
        End Get
    End Property

    Public Property IsDemoMode() As Boolean
        Get
            Return m_isDemoMode
        End Get
        Set(ByVal Value As Boolean)
            ' Setting True raises the shared DemoMode event every time, even when the flag was
            ' already True; setting False raises nothing.
            m_isDemoMode = Value
            If (Value = True) Then
                RaiseEvent DemoMode()
            End If
        End Set
    End Property

    Public ReadOnly Property IsFileNotFound() As Boolean
        Get
            Return m_isFileNotFound
        End Get
    End Property

    Public ReadOnly Property IsLicensed() As Boolean
        Get
            Return m_isLicensed
        End Get
    End Property

    Public ReadOnly Property IsMultiDomain() As Boolean
        Get
            Return m_isMultiDomain
        End Get
    End Property

    Public ReadOnly Property DomainName() As String
        Get
            Return m_currentDomainName
        End Get
    End Property

    Public ReadOnly Property LicensedDomainName() As String
        Get
            Return m_licensedDomainName
        End Get
    End Property

    Public ReadOnly Property LicensedMachineName() As String
        Get
            Return m_licensedMachineName
        End Get
    End Property

    Public ReadOnly Property MachineName() As String
        Get
            Return m_currentMachineName
        End Get
    End Property

    Public ReadOnly Property PathToLicenseFile() As String
        Get
            Return m_pathToLicFile
        End Get
    End Property

    Public Shared Function GetLicense(ByVal domainName As String, _
                                        ByVal machineName As String, _
                                        ByVal licenseFilePath As String) As License
        ' Even when m_setVars throws, the instance is still returned after the error is logged,
        ' with IsLicensed False and any fields filled so far; Nothing comes back only if the
        ' failure happens before the assignment.
        Dim lic As License = Nothing
        Try

            lic = New License()

            lic.m_currentDomainName = domainName
            lic.m_currentMachineName = machineName
            lic.m_pathToLicFile = licenseFilePath

            lic.m_setVars()

        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        Return lic

    End Function

    ''' <summary>
    ''' Private, so instances come only from GetLicense and TestOtherLicenseFile, which fill in the
    ''' names and path before checking.
    ''' </summary>
    Private Sub New()
        m_isDemoMode = False  ' default
    End Sub

    ''' <summary>
    ''' Nothing in the class raises ValidLicenseFound on its own, so callers decide when a license
    ''' counts as updated.
    ''' </summary>
    Public Sub RaiseLicenseUpdatedEvent()
        RaiseEvent ValidLicenseFound(Me)
    End Sub


    ''' <summary>
    ''' Reruns the checks with the same path and names. Flags that the taken path does not touch
    ''' keep their earlier values, such as IsExpired when the file has gone missing.
    ''' </summary>
    Public Sub Refresh()
        m_setVars()
    End Sub


    ''' <summary>
    ''' Checks a different file against this instance's domain and machine without changing this
    ''' instance. argListReport gets the readable report, which is Nothing for a missing file, and
    ''' it is left unchanged when an exception occurs. Any exception gives False, including one from
    ''' a file that cannot be read or decrypted.
    ''' </summary>
    Public Function TestOtherLicenseFile(ByVal filePath As String, _
                                ByRef argListReport As String) As Boolean
        Try
            ' Create an instance of a license, and use that instance to test
            ' whether it is valid.

            Dim lic As License
            lic = New License()

            lic.m_currentDomainName = m_currentDomainName
            lic.m_currentMachineName = m_currentMachineName
            lic.m_pathToLicFile = filePath

            lic.m_setVars()

            argListReport = lic.m_licArgList

            Return lic.IsLicensed


        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Reads the whole file, decrypts it and splits it on $, so a well-formed license gives six
    ''' strings in ArgNames order.
    ''' </summary>
    Private Function m_getDecryptedLicArgs() As String()
        Dim encStringRaw As String = m_getEncryptedLicInfo(m_pathToLicFile)
        Dim enc As Encryptor = New Encryptor()
        Dim decStringRaw As String = Encryptor.Decrypt(encStringRaw)

        Return decStringRaw.Split(SEP.ToCharArray)

    End Function

    ''' <summary>
    ''' Pairs each of the six labels with the field at the same index. Missing fields show &lt;no
    ''' information&gt;, and fields beyond the sixth are left out. For example a$b gives Domain: a
    ''' and Machine: b, then four lines of &lt;no information&gt;, joined with CR LF.
    ''' </summary>
    Private Function m_getDecryptionInfoPretty(ByVal decryptedArgs As String()) As String
        Dim s As String = String.Empty
        Dim numDecryptedArgs As Integer = decryptedArgs.Length
        Dim sArr() As String = New String() { _
             "Domain: " _
            , "Machine: " _
            , "Year: " _
            , "Month: " _
            , "Day: " _
            , "MultiDomain: " _
            }
        For i As Integer = 0 To sArr.Length - 1

            If (s <> String.Empty) Then
                s &= ControlChars.CrLf
            End If

            s &= sArr(i)

            If (i < numDecryptedArgs) Then
                s &= decryptedArgs(i)
            Else
                s &= "<no information>"
            End If

        Next

        Return s
    End Function

    ''' <summary>
    ''' Returns the file's full text. When opening or reading fails, the catch falls through to the
    ''' end of the function, which returns Nothing.
    ''' </summary>
    Private Function m_getEncryptedLicInfo(ByVal fullFileName As String) As String
        Dim encStringRaw As String

        Try
            Dim inFileStream As FileStream
            inFileStream = New FileStream(fullFileName, FileMode.Open)

            Dim sr As StreamReader
            sr = New StreamReader(inFileStream)

            encStringRaw = sr.ReadToEnd()
            sr.Close()
            inFileStream.Close()

            Return encStringRaw

        Catch ex As Exception
            encStringRaw = Nothing
        End Try

    End Function


    Private Sub m_getLicInfoFromArgs(ByVal args() As String)
        Dim licArgListLen As Integer = args.Length
        ' Any count other than exactly six clears IsLicensed and skips the domain, machine and
        ' expiry checks.
        If (licArgListLen <> 6) Then
            m_isLicensed = False
            Return
        End If

        m_isMultiDomain = False   ' default -- must be overridden by a 6th arg
        ' Only the exact, case-sensitive text MultiDomain in the sixth field turns multi-domain
        ' on.
        If ((licArgListLen >= 5) AndAlso (args(5) = "MultiDomain")) Then
            m_isMultiDomain = True

        End If

        ' If  multiDomain == true, then make any domain acceptable (in the future, maybe there
        ' will be a limited set of domains allowed)

        m_licensedDomainName = args(0)
        m_licensedMachineName = args(1)

        ' The domain comparison ignores case and is skipped for multi-domain licenses; the machine
        ' check below always applies.
        If ((m_isMultiDomain = False) AndAlso _
                (String.Compare(m_currentDomainName, m_licensedDomainName, True) <> 0)) Then
            m_isLicensed = False
        End If

        If (String.Compare(m_currentMachineName, m_licensedMachineName, True) <> 0) Then
            m_isLicensed = False
        End If

        ' Expiry never touches IsLicensed, so an expired license can still report IsLicensed True
        ' and callers must read IsExpired separately.
        m_isExpired = m_getIsExpired(args(2), args(3), args(4))

    End Sub

    ''' <summary>
    ''' Returns False for the never-expiring marker; otherwise it builds a date from the three
    ''' fields and compares it with the local time now. Non-numeric or out-of-range fields throw,
    ''' and m_setVars turns that into IsLicensed False and rethrows.
    ''' </summary>
    Private Function m_getIsExpired(ByVal y As String, ByVal m As String, ByVal d As String) As Boolean
        Dim dtExp As Date
        Dim rightNow As Date
        rightNow = Now

        m_getIsExpired = False

        ' The three fields are joined and lowercased before the comparison, so any mix of capitals
        ' in them matches.
        If ((y & m & d).ToLower = "NeverNeverNever".ToLower) Then
            m_getIsExpired = False
        Else

            dtExp = New Date(Convert.ToInt16(y), Convert.ToInt16(m), Convert.ToInt16(d))

            ' The expiry date carries a midnight time, so a license dated the 10th is already
            ' expired at any moment after 00:00 on the 10th.
            If (DateTime.Compare(rightNow, dtExp) > 0) Then
                m_getIsExpired = True
            Else

                m_isCloseToExpire = False

                ' Near-expiry means fewer than five days remain. With now at noon on the 1st and
                ' expiry on the 6th, now plus five days is noon on the 6th, later than 00:00 on
                ' the 6th, so the flag is set.
                If (DateTime.Compare(rightNow.AddDays(5), dtExp) > 0) Then
                    m_dtExpiration = dtExp
                    m_isCloseToExpire = True
                End If

            End If

        End If

    End Function

    ''' <summary>
    ''' Accepts any domain but only the machine named DemoMachine, ignoring case. It reads no file
    ''' and leaves the expiry flags as they were.
    ''' </summary>
    Private Sub m_setVarsIsraeli()
        m_isLicensed = True
        m_isMultiDomain = True

        m_licensedMachineName = "DemoMachine"

        If (String.Compare(m_currentMachineName, m_licensedMachineName, True) <> 0) Then
            m_isLicensed = False
        End If
    End Sub

    Private Sub m_setVars()
        ' Starting from True means each later check only has to clear the flag; nothing sets it
        ' back to True afterwards.
        m_isLicensed = True  ' default.  must be overridden by a log-file entry

        Try
            ' A missing file clears IsLicensed without raising an exception. The report and the
            ' licensed names keep their previous values.
            m_isFileNotFound = Not File.Exists(m_pathToLicFile)
            If (m_isFileNotFound = True) Then
                m_isLicensed = False
            End If

            If (m_isFileNotFound = False) Then
                Dim rawArgs() As String = m_getDecryptedLicArgs()

                ' The report is built before validation, so it is available even when the field
                ' count is wrong.
                m_licArgList = m_getDecryptionInfoPretty(rawArgs)

                m_getLicInfoFromArgs(rawArgs)
            End If
        Catch
            ' The flag is cleared before rethrowing, so a caller that catches the exception, as
            ' GetLicense does, still sees an unlicensed instance.
            m_isLicensed = False
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Index of each field in the decrypted $-separated list; the parsing code uses the same
    ''' positions as literal numbers.
    ''' </summary>
    Private Enum ArgNames
        DomainName = 0
        MachineName = 1
        Year = 2
        Month = 3
        Day = 4
        MultiDomain = 5
    End Enum

End Class
