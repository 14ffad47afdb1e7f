' Checks a registration code against a username and manages the registration flow in the registry.
' CheckRegistration rebuilds the expected digits from the username, using the offset, digit
' counts, order and fill string set by the five-argument constructor, and compares them with
' RegCode. Registered re-runs that check on every read. RegistrationCheckingProcess loads the
' stored code for the current Act! logon and shows a trial form when it fails. RegisterCode saves
' a code only once it validates.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Windows.Forms

Public Class FenmelixRegistrationInfo

    Private m_sUsername As String
    Private m_iDigits As Integer
    Private m_sCode As String
    ''' <summary>
    ''' Number of code positions not derived from the username; m_iDigits minus this is how many
    ''' username characters are used.
    ''' </summary>
    Private m_iUselessDigits As Integer
    Private m_iOffset As Integer
    ''' <summary>
    ''' Comma-separated with one entry per code character: "?" or a 1-based index into the derived
    ''' digits.
    ''' </summary>
    Private m_sOrder As String
    Private m_sFillString As String

    'Constructeur
    Sub New()
    End Sub

    Sub New(ByVal Offset As Integer, ByVal TotalDigits As Integer, ByVal UselessDigits As Integer, ByVal Order As String, ByVal FillString As String)

        m_iOffset = Offset
        m_iDigits = TotalDigits
        m_iUselessDigits = UselessDigits
        m_sFillString = FillString
        m_sOrder = Order

    End Sub

    Public Property Username() As String
        Get
            Return m_sUsername
        End Get
        Set(ByVal value As String)
            m_sUsername = value
        End Set
    End Property

    Public ReadOnly Property Registered() As Boolean
        Get

            ' No caching, so a new Username or RegCode changes the answer at once.
            Return CheckRegistration()

        End Get
    End Property

    Public Property RegCode() As String
        Get
            Return m_sCode
        End Get
        Set(ByVal value As String)
            m_sCode = value
        End Set
    End Property

    'Vérification de l'enregistrement
    Private Function CheckRegistration() As Boolean
        Dim i As Integer
        Dim iVal As Integer

        Dim asParts() As String
        Dim sChr As Char
        Dim sActualCode As String
        Dim sReference As String

        Dim sNumbers() As String
        Dim sUsername As String

        Dim l As Integer

        If m_sCode Is Nothing Then Return False
        If m_sCode.Length <> m_iDigits Then Return False
        'vérif controle du code d'enregistrement
        For i = 0 To m_sUsername.Length - 1
            sChr = m_sUsername.Substring(i, 1)
            If sChr <> " " Then
                ' Only ASCII A–Z are lowercased (adding 32), and spaces are dropped, so "Ab C"
                ' becomes "abc".
                If Asc(sChr) > 64 AndAlso Asc(sChr) < 91 Then
                    'minuscules
                    sUsername = sUsername & Chr(Asc(sChr) + 32)
                Else
                    sUsername = sUsername & sChr
                End If
            End If
        Next i

        l = m_iDigits - m_iUselessDigits
        ' The fill string is appended once before cutting to exactly l characters.
        If sUsername.Length < l Then sUsername = sUsername & m_sFillString
        sUsername = sUsername.Substring(0, l)

        ReDim sNumbers(l - 1)
        For i = 0 To l - 1
            iVal = Asc(sUsername.Substring(i, 1)) - m_iOffset
            ' Keeps the last character of the decimal text. With offset 48, 'a' gives 49 ("9"),
            ' 'b' gives 50 ("0") and 'c' gives 51 ("1").
            sNumbers(i) = iVal.ToString.Substring(iVal.ToString.Length - 1, 1)
        Next i

        'génère le codeactuel
        asParts = m_sOrder.Split(",")
        For i = 0 To asParts.GetUpperBound(0)
            If asParts(i) = "?" Then
                sReference = sReference & "?"   '"random" integer char
            Else
                ' The order entry is converted implicitly to an index and reduced by one because
                ' entries are 1-based.
                sReference = sReference & sNumbers(asParts(i) - 1)
            End If
        Next
        For i = 0 To asParts.GetUpperBound(0)
            If asParts(i) = "?" Then
                ' A "?" is written on both sides, so any code character at that position passes.
                sActualCode = sActualCode & "?"  '"random" real char
            Else
                ' The code is read by position i, matching the order entry at the same index.
                sActualCode = sActualCode & m_sCode.Substring(i, 1)
            End If
        Next

        ' With digits 5, useless 2 and order "2,?,1,3,?", "abc" gives the reference "0?91?", so
        ' code "0x91y" is accepted.
        Return (sReference = sActualCode)
    End Function


#Region "/   API   /"
    ''' <summary>
    ''' Display User Registration Screen
    ''' </summary>
    Public Shared Sub DisplayHelpScreen(ByRef ExpReg As FenmelixRegistrationInfo, ByVal AppName As String, appVersion As String, AppKey As String, AppCode As Integer)

        If Not ExpReg Is Nothing Then
            Dim HelpScreen As New FormAboutReg(AppName, appVersion, ExpReg)
            If HelpScreen.ShowDialog = Windows.Forms.DialogResult.OK Then
                RegisterCode(ExpReg, AppKey)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Judges the code in ExpReg: a valid one is stored and welcomed, a wrong one refused. True
    ''' when it is valid.
    ''' </summary>
    Friend Shared Function RegisterCode(ByRef ExpReg As FenmelixRegistrationInfo, AppKey As String) As Boolean

        Dim regKey As RegistryKey

        If ExpReg.Registered Then
            MessageBox.Show("Congratulations. You are now registered." & vbCrLf & "Please restart the program and enjoy it!")
            ' The code is stored under HKCU\<AppKey>\Registration, keyed by username, where
            ' RegistrationCheckingProcess reads it back.
            regKey = Registry.CurrentUser.CreateSubKey(AppKey & "\Registration")
            regKey.SetValue(ExpReg.Username, ExpReg.RegCode)
            Return True
        Else
            MessageBox.Show("The registration number entered is not valid for your current username.")
            Return False
        End If

    End Function

    ''' <summary>
    ''' Main Registration Process
    ''' </summary>
    Public Shared Function RegistrationCheckingProcess(ByRef ExpReg As FenmelixRegistrationInfo, ACTAPP As Act.UI.ActApplication, ByVal AppName As String, appversion As String, AppKey As String, SoftwareCode As String, TrialDays As Integer) As Boolean


        Dim regKey As RegistryKey
        Dim TrialCheck As FormTrial
        Dim IsRegisteredBySerial As Boolean = False

        ' Serial-number registration takes precedence; when it succeeds, no registry or trial
        ' check runs.
        If clsRegBySerialNumber.isRegBySerial Then
            IsRegisteredBySerial = clsRegBySerialNumber.Registered
        End If

        If Not IsRegisteredBySerial Then

            ' If ExpReg or ACTAPP is Nothing, the method falls through and returns True.
            If Not ExpReg Is Nothing Then
                If Not ACTAPP Is Nothing Then

                    ExpReg.Username = ACTAPP.ActFramework.CurrentUser.UserLogOn
                    regKey = Registry.CurrentUser.CreateSubKey(AppKey & "\Registration")
                    ' A missing value leaves RegCode as Nothing, which CheckRegistration rejects.
                    ExpReg.RegCode = CType(regKey.GetValue(ExpReg.Username), String)


                    If Not ExpReg.Registered Then
                        TrialCheck = New FormTrial(ExpReg, AppName, SoftwareCode, TrialDays, AppKey)
                        ' Only an OK result from the trial form lets an unregistered user
                        ' continue.
                        If TrialCheck.ShowDialog <> Windows.Forms.DialogResult.OK Then
                            Return False
                        End If
                    End If

                End If
            End If
        End If


        Return True

    End Function

#End Region

End Class
