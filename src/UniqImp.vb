''' <summary>
''' Removes repeated strings from a Nothing-terminated array, keeping each distinct value once in
''' first-seen order; results are read through Ret.
''' </summary>
Public Class UniqImp
	Dim BufObj(50000) As String
	Dim countObj As Integer = 0

	Public Sub New(ByVal BufObj0() As String)
		Dim index As Integer = 0
		Dim index2 As Integer = 0
		Do While BufObj0(index) IsNot Nothing
			If Not BufObj0(index + 0).StartsWith("*") Then
				Dim obj As String = BufObj0(index + 0)
				Dim index3 As Integer = index
				index2 = index
				Do While BufObj0(index2) IsNot Nothing
					If obj = BufObj0(index2 + 0) Then
						' Marking in the caller's array makes the outer loop skip later copies.
						BufObj0(index2 + 0) = "*" & BufObj0(index2 + 0)
					End If
					index2 += 1
				Loop
				BufObj(countObj + 0) = BufObj0(index3 + 0).Replace("*", "")
				countObj += 1
			End If
			index += 1
		Loop
	End Sub

	Public ReadOnly Property Ret() As String()
		Get
			Return BufObj
		End Get
	End Property
End Class
