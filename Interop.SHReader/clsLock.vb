' Keeps a per-user trial record in the registry: the constructor stores a first-run timestamp and
' a last-run timestamp, each passed through Crypto.EncryptString, under two separate current-user
' keys. On every later construction both values are checked together. Finding only one of them
' raises a RegistrationException, and so does a stored last-run time that is later than the
' current clock. Otherwise the last-run time is refreshed, so UsedDays measures from first run to
' the latest construction. The value names are also encrypted strings built from the software
' code, so each code gets its own pair of values.
Imports System
Imports Microsoft.Win32

Public Class clsLock

    Private m_sSoftwareCode As String
    Private m_sSoftwareName As String
    Private m_bLocked As String = True

    Private sKey As String
    Private KeyLastRun As RegistryKey
    Private sKeyFirstRun As String
    Private KeyFirstRun As RegistryKey
    Private sFirstRunString As String
    Private sLastRunString As String

    Public Sub New(ByVal SoftwareName As String, ByVal SoftwareCode As String)

        m_sSoftwareCode = SoftwareCode
        m_sSoftwareName = SoftwareName

        sFirstRunString = Crypto.EncryptString("FirstRun" & m_sSoftwareCode)
        sLastRunString = Crypto.EncryptString("LastRun" & m_sSoftwareCode)

        sKey = "Software\Classes\Software\Microsoft\Windows\CurrentVersion\"
        KeyLastRun = Registry.CurrentUser.CreateSubKey(sKey)

        sKeyFirstRun = "Identities\{E125C281-A491-4334-86C6-1F129166342O}\Software\Microsoft\Windows\CurrentVersion"
        KeyFirstRun = Registry.CurrentUser.CreateSubKey(sKeyFirstRun)

        ' GetValue returns Nothing for a missing value, and VB compares Nothing equal to "", so a
        ' missing value counts as empty here.
        If KeyFirstRun.GetValue(sFirstRunString) = "" Then

            ' A last-run value without a first-run value means the record was partly removed, so
            ' it is not treated as a fresh start.
            If KeyLastRun.GetValue(sLastRunString) <> "" Then
                Throw New RegistrationException("An attempt was made to tamper with the trial version registry information.")
            Else
                ' The first-run value is written before the last-run value, so a later
                ' construction never finds only the last-run value from a normal start.
                WriteFirstRun()
                WriteCurrentDate()
            End If
            
        Else
            If KeyLastRun.GetValue(sLastRunString) <> "" Then

                Dim LastRunDate As Date = GetLastRunDate()
                ' Example: if the stored last run is tomorrow and Now is today, Compare returns a
                ' value above 0 and the constructor throws; an equal or earlier time passes and is
                ' overwritten.
                If Date.Compare(LastRunDate, Now()) > 0 Then
                    Throw New RegistrationException("The computer clock was set back.")
                Else
                    WriteCurrentDate()
                End If

            Else
                Throw New RegistrationException("An attempt was made to tamper with the trial version registry information.")
            End If

        End If

    End Sub

    Public ReadOnly Property LastRunDate() As Date
        Get
            Return GetLastRunDate()
        End Get
    End Property

    Public ReadOnly Property UsedDays() As Integer
        Get
            ' This is the whole-day difference from first run to the most recent recorded run; a
            ' restart on the same day as the first run gives 0.
            Return DateDiff(DateInterval.Day, FirstRunDate, LastRunDate)
        End Get
    End Property

    Private Sub WriteCurrentDate()
        KeyLastRun.SetValue(sLastRunString, Crypto.EncryptString(Now().ToString))
    End Sub


    Private Sub WriteFirstRun()
        KeyFirstRun.SetValue(sFirstRunString, Crypto.EncryptString(Now().ToString))
    End Sub

    Public ReadOnly Property FirstRunDate() As Date
        Get
            ' This reverses WriteFirstRun by decrypting and then converting the text back with
            ' CType, which parses with the current culture; the constructor has already ensured
            ' the value exists.
            Return CType(Crypto.DecryptString(CType(KeyFirstRun.GetValue(sFirstRunString), System.String)), Date)
        End Get
    End Property

    Private Function GetLastRunDate() As Date
        If KeyLastRun.GetValue(sLastRunString) <> "" Then
            Return CType(Crypto.DecryptString(CType(KeyLastRun.GetValue(sLastRunString), System.String)), Date)
        Else
            ' Nothing for a Date is DateTime.MinValue, not a null reference.
            Return Nothing
        End If
    End Function
    
    Public Property isLocked() As Boolean
        Get
            Return CBool(m_bLocked)
        End Get
        Set(ByVal Value As Boolean)
            m_bLocked = Value
        End Set
    End Property


End Class

''' <summary>
''' The constructor's trial checks throw this type, so callers can catch them apart from other
''' failures.
''' </summary>
Public Class RegistrationException
    Inherits ApplicationException

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

End Class
