' Stand-in for the maker's GE_Encryt library, which is not published. It holds only the member that
' SQLBakLite calls, with a plain scheme of its own: the "encrypted" text is the Base64 of the UTF-8
' text (stubs/registry.sh writes the registry values that way).
Public Class clsEncrypt

	Public Function Decrypt_Txt(Txt As String) As String
		Return System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(Txt))
	End Function

End Class
