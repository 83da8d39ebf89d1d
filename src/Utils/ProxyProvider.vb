Imports Alberix.IAP.Alberix.IAP
Imports System.IO
Imports System.Net
Imports System.Xml

Namespace Utils

''' <summary>
''' Holds a proxy address, port and credentials, builds an IWebProxy from them, and persists them to
''' proxydefs.xml in the application directory. Every attribute in that file is written through
''' SecurityProvider.Encrypt and read back through SecurityProvider.Decrypt. Both sides therefore
''' depend on the same shared key and IV. NeedProxy decides from the system default proxy whether
''' the service endpoint is reached through a proxy at all.
''' </summary>
Friend Class ProxyProvider

	Public Shared filename As String = My.Application.Info.DirectoryPath & "\proxydefs.xml"

	Public Address As String
	Public Port As Integer
	Public User As String
	Public Pass As String

	Public Sub New(ByVal address As String, ByVal port As Integer, ByVal user As String, ByVal pass As String)
		Me.Address = address
		Me.Port = port
		Me.User = user
		Me.Pass = pass
	End Sub

	Public ReadOnly Property Proxy As IWebProxy
		Get
			Dim wp As New WebProxy
			wp.Address = New Uri(String.Format("{0}:{1}", Me.Address, Me.Port))
			' Credentials are attached only when a user name is present; an empty user means an
			' anonymous proxy.
			If (Not String.IsNullOrEmpty(Me.User)) Then
				Dim nc As New NetworkCredential(Me.User, Me.Pass)
				wp.Credentials = nc
			End If
			Return wp
		End Get
	End Property

    Public Shared Function NeedProxy(ByRef ws As Global.Alberix.IAP.Alberix.IAP.IAPService) As Boolean
        Dim settings = WebRequest.DefaultWebProxy
        ' True when the default proxy does not bypass the service Url, i.e. requests would be
        ' routed through it.
        Dim isBypassed = settings.IsBypassed(New Uri(ws.Url))
        Return Not isBypassed
    End Function

	Public Shared Function LoadConfigs() As ProxyProvider
		Dim dl As ProxyProvider = Nothing
		' A missing file makes File.OpenText throw to the caller.
		Using sr As StreamReader = File.OpenText(filename)
			Using xr As XmlTextReader = New XmlTextReader(sr)
				xr.Read()
				Do
					' Only elements named proxy are read; if several exist the last one wins, and
					' if none exist the method returns Nothing.
					If xr.LocalName.Equals("proxy") Then
						Dim address As String = xr.GetAttribute("address")
						If (Not String.IsNullOrEmpty(address)) Then
							address = SecurityProvider.Decrypt(address)
						End If
						Dim port As Integer = 0
						Dim port_ As String = xr.GetAttribute("port")
						If (Not String.IsNullOrEmpty(port_)) Then
							' A missing, undecryptable or non-numeric port leaves port at 0,
							' because Decrypt returns "" on failure and TryParse then fails.
							Int32.TryParse(SecurityProvider.Decrypt(port_), port)
						End If
						Dim user As String = xr.GetAttribute("user")
						If (Not String.IsNullOrEmpty(user)) Then
							user = SecurityProvider.Decrypt(user)
						End If
						Dim pass As String = xr.GetAttribute("pass")
						If (Not String.IsNullOrEmpty(pass)) Then
							pass = SecurityProvider.Decrypt(pass)
						End If
						dl = New ProxyProvider(address, port, user, pass)
					End If
				Loop While xr.Read()
			End Using
		End Using
		Return dl
	End Function

	Public Shared Function SaveConfigs(ByVal address As String, ByVal port As Integer, Optional ByVal user As String = "", Optional ByVal pass As String = "") As Boolean
		Dim returnCode = False
		' CreateText replaces any existing file; an exception while opening it is not caught here,
		' and only failures during writing turn into False.
		Using sw As StreamWriter = File.CreateText(filename)
			Using xw As XmlTextWriter = New XmlTextWriter(sw)
				Try
					xw.WriteStartDocument()
					xw.WriteStartElement("proxy")
					xw.WriteAttributeString("address", SecurityProvider.Encrypt(address))
					xw.WriteAttributeString("port", SecurityProvider.Encrypt(port.ToString))
					' An empty user or pass still encrypts to one padded block, so LoadConfigs
					' decrypts it back to "" and Proxy then skips credentials.
					xw.WriteAttributeString("user", SecurityProvider.Encrypt(user))
					xw.WriteAttributeString("pass", SecurityProvider.Encrypt(pass))
					xw.WriteEndElement()
					xw.Close()
					returnCode = True
				Catch ex As Exception
					returnCode = False
				End Try
			End Using
		End Using
		Return returnCode
	End Function

	Public Function SaveConfigs() As Boolean
		Return SaveConfigs(Me.Address, Me.Port, Me.User, Me.Pass)
	End Function

End Class

End Namespace
