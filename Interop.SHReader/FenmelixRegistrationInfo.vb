''' <summary>
''' Checks a registration code against a username. The constructor sets the code length, how many
''' code positions are ignored, a per-character offset, the position order and a fill string.
''' Username and RegCode are set afterwards, and each read of Registered runs the check again. The
''' check derives one digit from each leading character of the normalized username, then compares
''' those digits with the code's characters in the configured order, with "?" positions ignored on
''' both sides.
''' </summary>
Public Class FenmelixRegistrationInfo

    Private m_sUsername As String
    Private m_iDigits As Integer
    Private m_sCode As String
    Private m_iUselessDigits As Integer
    Private m_iOffset As Integer
    Private m_sOrder As String
    Private m_sFillString As String

    Public Sub New()
        'Default constructor
    End Sub

    Public Sub New(ByVal Offset As Integer, _
            ByVal TotalDigits As Integer, _
            ByVal UselessDigits As Integer, _
            ByVal Order As String, _
            ByVal FillString As String)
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
        Set(ByVal Value As String)
            m_sUsername = Value
        End Set
    End Property

    Public ReadOnly Property Registered() As Boolean
        Get
            Return CheckRegistration()
        End Get
    End Property

    Public Property RegCode() As String
        Get
            Return m_sCode
        End Get
        Set(ByVal Value As String)
            m_sCode = Value
        End Set
    End Property

    Private Function CheckRegistration() As Boolean
        Dim CurrentDigit As Integer
        Dim TotalNumberOfDigits As Integer
        Dim CurrentChar As Char
        Dim FormattedCommand As String
        Dim FormattedRegistration As String
        Dim RegistrationCodes As String()
        Dim Commands As String()
        Dim FormattedUsername As String

        ' A missing code, or one whose length differs from the configured total, fails before the
        ' username is read.
        If m_sCode Is Nothing Then Return False
        If m_sCode.Length <> m_iDigits Then Return False

        Dim i As Integer
        ' Normalizes the username: spaces are dropped, A–Z are lowered by adding 32 to the
        ' character code, and every other character is kept as it is.
        For i = 0 To (m_sUsername.Length) - 1
            CurrentChar = CType(m_sUsername.Substring(i, 1), Char)
            If CurrentChar <> " " Then
                If Asc(CurrentChar) > 64 AndAlso Asc(CurrentChar) < 91 Then 'Search for capital letters
                    FormattedUsername &= Chr(Asc(CurrentChar) + 32)     'Capital letter to lower case
                Else
                    FormattedUsername &= CurrentChar
                End If
            End If
        Next
        ' Only this many characters of the username produce digits, and the fill string is
        ' appended once, not repeated.
        TotalNumberOfDigits = m_iDigits - m_iUselessDigits
        If FormattedUsername.Length < TotalNumberOfDigits Then FormattedUsername &= m_sFillString

        FormattedUsername = FormattedUsername.Substring(0, TotalNumberOfDigits)
        ReDim RegistrationCodes(TotalNumberOfDigits - 1)
        For i = 0 To TotalNumberOfDigits - 1
            ' The digit is the last character of the offset character code as text; for example
            ' 'a' (97) with offset 50 gives 47, so the digit is "7".
            CurrentDigit = Asc(FormattedUsername.Substring(i, 1)) - m_iOffset
            RegistrationCodes(i) = CurrentDigit.ToString.Substring(CurrentDigit.ToString.Length - 1, 1)
        Next
        ' Each Order entry is either "?" or a 1-based index into the derived digits, and its place
        ' in the list is the code position it checks; for example Order "2,?,1" with digits
        ' "7","4" expects "4?7".
        Commands = m_sOrder.Split(",")
        For i = 0 To Commands.GetUpperBound(0)
            If Commands(i) = "?" Then
                'We're looking for a useless digit.
                FormattedCommand &= "?"
            Else
                'Not a useless digit.  Add to formatted command
                FormattedCommand &= RegistrationCodes(Commands(i) - 1)
            End If
        Next

        ' Code character i is kept wherever Order entry i is not "?", so a code "4x7" becomes
        ' "4?7" and matches the example above.
        For i = 0 To Commands.GetUpperBound(0)
            If Commands(i) = "?" Then
                'We're looking for a useless digit.
                FormattedRegistration &= "?"
            Else
                'Not a removable digit.  Add to formatted registration
                FormattedRegistration &= m_sCode.Substring(i, 1)
            End If
        Next

        Return (FormattedCommand = FormattedRegistration)
    End Function

End Class
