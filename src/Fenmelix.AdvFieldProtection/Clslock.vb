''' <summary>
''' Trial lock keeping first-run and last-run dates, passed through Crypto.EncryptString, under two
''' separate HKCU keys. The constructor throws RegistrationException when they disagree.
''' </summary>
Public Class clsLock
    Private m_sSoftwareCode As String 'variable globale as-hoc
    Private m_sSoftwareName As String 'variable globale as-hoc
    ''' <summary>
    ''' Held as the text of a Boolean and converted with CBool, starting as True.
    ''' </summary>
    Private m_bLocked As String = CStr(True) 'variable globale as-hoc
    Private sKey As String  'Stockage des valeurs dans la Registry
    Private KeyLastRun As Microsoft.Win32.RegistryKey
    Private sKeyFirstRun As String 'Stockage des valeurs dans la Regist
    Private KeyFirstRun As Microsoft.Win32.RegistryKey
    Private sFirstRunString As String
    Private sLastRunString As String

    Public Sub New(ByVal SoftwareName As String, ByVal SoftwareCode As String)
        m_sSoftwareCode = SoftwareCode
        m_sSoftwareName = SoftwareName
        ' Value names include the software code, so each product keeps its own dates under the
        ' same keys.
        sFirstRunString = Crypto.EncryptString("FirstRun" + m_sSoftwareCode)
        sLastRunString = Crypto.EncryptString("LastRun" + m_sSoftwareCode)
        sKey = "Software\Classes\Software\Microsoft\Windows\CurrentVersion\"
        KeyLastRun = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(sKey)
        sKeyFirstRun = "Identities\{E125C281-A491-4334-86C6-1F129166342O}\Software\Microsoft\Windows\CurrentVersion"
        KeyFirstRun = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(sKeyFirstRun)
        ' There are four cases. With neither value, this is a first run and both are written. With
        ' only one of the two present, the registry was tampered with. With both, the last run
        ' must not be later than now.
        If KeyFirstRun.GetValue(sFirstRunString) = "" Then
            'the first-run registry key is missing, but we know
            'that the program has been run before - this is an attempt
            'to re-start the trial period from the beginning. Throw a security error.
            If KeyLastRun.GetValue(sLastRunString) <> "" Then
                Dim r As New RegistrationException("An attempt was made to tamper with the trial version registry information.")
                Throw r
            Else
                WriteFirstRun()
                WriteCurrentDate()
            End If
        Else
            'First Run key exists. Check if the last run key exists. If it does not, this
            'is a second attempt to tamper with registry and start the trial over.
            If KeyLastRun.GetValue(sLastRunString) <> "" Then

                'Last Run key exists. Check if the current run is later than 
                'the last run and if not, throw a security error.
                Dim LastRunDate As DateTime = GetLastRunDate()

                ' A stored last run later than now means the clock went back. Otherwise the last
                ' run moves to now.
                If LastRunDate > Now Then
                    Dim r As New RegistrationException("The computer clock was set back.")
                    Throw r
                Else
                    'In all other cases, we just create a new Last Run key with the current date.
                    WriteCurrentDate()
                End If

            Else
                'If here, the first run key exists but the last run key does not - this is an attempt
                'to restart the trial. Throw a security error.
                Dim r As New RegistrationException("An attempt was made to tamper with the trial version registry information.")
                Throw r
            End If
        End If
    End Sub

    Public ReadOnly Property LastRunDate() As System.DateTime
        Get
            Return GetLastRunDate()
        End Get
    End Property

    Public ReadOnly Property UsedDays() As Integer
        Get
            ' Whole days from first run to last stored run, e.g. first run on the 1st and last run
            ' on the 11th gives 10. The constructor has already moved the last run to now.
            Return DateDiff(DateInterval.Day, Me.FirstRunDate, Me.LastRunDate)
        End Get
    End Property

    Private Sub WriteCurrentDate()
        ' Dates are written with Now.ToString and read with CDate, so both depend on the current
        ' culture's date format.
        KeyLastRun.SetValue(sLastRunString, Crypto.EncryptString(Now.ToString))
    End Sub

    Private Sub WriteFirstRun()
        KeyFirstRun.SetValue(sFirstRunString, Crypto.EncryptString(Now.ToString))
    End Sub

    Public ReadOnly Property FirstRunDate() As System.DateTime
        Get
            Return CDate(Crypto.DecryptString(CStr(KeyFirstRun.GetValue(sFirstRunString))))
        End Get
    End Property

    Private Function GetLastRunDate() As DateTime
        ' Without a last-run value the function returns DateTime's default value.
        If KeyLastRun.GetValue(sLastRunString) <> "" Then
            GetLastRunDate = CDate(Crypto.DecryptString(CStr(KeyLastRun.GetValue(sLastRunString))))
        End If
    End Function

    Public Property isLocked() As Boolean
        Get
            Return CBool(m_bLocked) 'Return the value with your conversion function
        End Get
        Set(ByVal Value As Boolean)
            m_bLocked = CStr(Value)
        End Set
    End Property


End Class

Public Class RegistrationException
    Inherits System.ApplicationException

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

End Class
