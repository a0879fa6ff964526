' Stand-ins for the host framework's crypto helper (ISH.Crypto), its cloud login
' (CloudServices) and the CefSharp browser set-up, which are not to be had. AESCrypto does real
' AES (key and IV derived from password and salt); the cloud login is a plain dialog; CefSharp
' only records its settings (no browser).
Namespace ISH.Crypto
    Public Class AESCrypto
        Private Shared Function Create(ByVal password As String, ByVal salt As String) As System.Security.Cryptography.Aes
            Dim kdf As New System.Security.Cryptography.Rfc2898DeriveBytes(password, System.Text.Encoding.UTF8.GetBytes(salt.PadRight(8, "."c)), 1000)
            Dim aes As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create
            aes.Key = kdf.GetBytes(32)
            aes.IV = kdf.GetBytes(16)
            Return aes
        End Function

        ''' <summary>The text encrypted, as Base64.</summary>
        Public Shared Function EncryptByPassword(ByVal plain As String, ByVal password As String, ByVal salt As String) As String
            Using aes = Create(password, salt), enc = aes.CreateEncryptor
                Dim b As Byte() = System.Text.Encoding.UTF8.GetBytes(plain)
                Return Convert.ToBase64String(enc.TransformFinalBlock(b, 0, b.Length))
            End Using
        End Function

        ''' <summary>The decrypted text; "" when the text can't be decrypted.</summary>
        Public Shared Function DecryptByPassword(ByVal cipher As String, ByVal password As String, ByVal salt As String) As String
            Try
                Using aes = Create(password, salt), dec = aes.CreateDecryptor
                    Dim b As Byte() = Convert.FromBase64String(cipher.Trim)
                    Return System.Text.Encoding.UTF8.GetString(dec.TransformFinalBlock(b, 0, b.Length))
                End Using
            Catch ex As Exception
                Return ""
            End Try
        End Function
    End Class
End Namespace

Namespace CloudServices
    Public Class CloudUser
        Public ReadOnly Property URL As String
        Public ReadOnly Property UserName As String
        Public ReadOnly Property Password As String
        Public Sub New(ByVal url As String, ByVal userName As String, ByVal password As String)
            Me.URL = url
            Me.UserName = userName
            Me.Password = password
        End Sub
    End Class

    Public Class CloudServices
        Public Shared Property CurrentUser As CloudUser

        Public Shared Sub Register(ByVal url As String, ByVal userName As String, ByVal password As String)
            CurrentUser = New CloudUser(url, userName, password)
        End Sub
    End Class

    ''' <summary>The cloud login dialog: URL, user and password; ShowDialog answers True for OK.</summary>
    Public Class FLoginDialog
        Inherits Form
        Private ReadOnly m_Url As New TextBox With {.Dock = DockStyle.Top}
        Private ReadOnly m_User As New TextBox With {.Dock = DockStyle.Top}
        Private ReadOnly m_Pwd As New TextBox With {.Dock = DockStyle.Top, .UseSystemPasswordChar = True}

        Public Sub New()
            Text = "Cloud Login"
            Height = 260
            Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            Dim cancel As New Button With {.Text = "Abbrechen", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}
            Controls.AddRange(New Control() {ok, cancel, m_Pwd, Caption("Passwort"), m_User, Caption("Benutzer"), m_Url, Caption("URL")})
            AcceptButton = ok
            CancelButton = cancel
        End Sub

        Private Shared Function Caption(ByVal text As String) As Label
            Return New Label With {.Text = text, .Dock = DockStyle.Top, .AutoSize = False, .Height = 18}
        End Function

        Public Property CloudUrl As String
            Get
                Return m_Url.Text
            End Get
            Set(value As String)
                m_Url.Text = value
            End Set
        End Property
        Public Property Username As String
            Get
                Return m_User.Text
            End Get
            Set(value As String)
                m_User.Text = value
            End Set
        End Property
        Public Property Passwort As String
            Get
                Return m_Pwd.Text
            End Get
            Set(value As String)
                m_Pwd.Text = value
            End Set
        End Property

        Public Shadows Function ShowDialog() As Boolean?
            Return MyBase.ShowDialog() = DialogResult.OK
        End Function
    End Class
End Namespace

Namespace CefSharp
    Public Class Cef
        Public Shared ReadOnly Property IsInitialized As Boolean
            Get
                Return Settings IsNot Nothing
            End Get
        End Property
        Public Shared Property Settings As WinForms.CefSettings

        ''' <summary>
        ''' Nothing is started here: the settings are only stored and True is always returned, so
        ''' IsInitialized becomes true as soon as Settings is set. CefSharp's Cef.Initialize starts
        ''' the Chromium runtime with these settings and can report failure.
        ''' </summary>
        Public Shared Function Initialize(ByVal settings As WinForms.CefSettings) As Boolean
            Cef.Settings = settings
            Return True
        End Function
    End Class
End Namespace

Namespace CefSharp.WinForms
    Public Class CefSettings
        Public Property BrowserSubprocessPath As String
        Public Property LocalesDirPath As String
        Public Property ResourcesDirPath As String
        Public ReadOnly Property CefCommandLineArgs As New Dictionary(Of String, String)
    End Class
End Namespace
