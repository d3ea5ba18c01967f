Module languages_modul
	'Renvoie le message de ce nom, lu dans languages.txt (lignes nom=message) livre a cote du programme
	Public Function get_message_from_file(ByVal message_name As String) As String
		Dim line As String
		For Each line In System.IO.File.ReadAllLines(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "languages.txt"))
			If Left(line, Len(message_name) + 1) = message_name & "=" Then
				Return Mid(line, Len(message_name) + 2)
			End If
		Next
		Return ""
	End Function
End Module
