Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The settings of the window, kept as XML in CFG.XML beside the executable.
''' </summary>
Public Class Cfg
	Public Property NomArchBak As String
	Public Property EsAnxFchNom As Boolean
	Public Property EsBrrBak As Boolean
	Public Property EsBrrDsBak As Boolean
	Public Property EsCopA As Boolean
	Public Property EsIclDbAdc As Boolean
	Public Property EsComp As Boolean
	Public Property EsNtfMail As Boolean
	Public Property FmtComp As SQLBakLite.FmtComp = SQLBakLite.FmtComp.Zip
	Public Property FldrCopA As String
	Public Property DsBak As Integer = 5
	Public Property LstDbAdc As String
	Public Property NtfA As String
	Public Property RutWinRAR As String
	Public Property PmtWinRAR As String = "a -ep"
	Public Property MailSMTP As String
	Public Property MailUsr As String
	Public Property MailPsw As String

	Public Sub Sz(Pth As String)
		Using Fs As FileStream = File.Create(Pth)
			Dim Xs As New XmlSerializer(GetType(Cfg))
			Xs.Serialize(Fs, Me)
		End Using
	End Sub

	''' <summary>
	''' A file that isn't there yet (first start) gives the defaults.
	''' </summary>
	Public Shared Function Dz(Pth As String) As Cfg
		If Not File.Exists(Pth) Then Return New Cfg

		Using Fs As FileStream = File.OpenRead(Pth)
			Dim Xs As New XmlSerializer(GetType(Cfg))
			Return Xs.Deserialize(Fs)
		End Using
	End Function
End Class
