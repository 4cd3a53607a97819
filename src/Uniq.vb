''' <summary>
''' Collapses a flat array of eight-field records, ended by a Nothing entry, into one record per
''' distinct first field. For each first field it keeps the copy whose eighth field is longest, and
''' the results are read through Ret.
''' </summary>
Public Class Uniq
	Dim BufObj(50000) As String
	Dim countObj As Integer = 0


	Public Sub New(ByVal BufObj0() As String)
		Dim index As Integer = 0
		Dim index2 As Integer = 0
		Do While BufObj0(index) IsNot Nothing
			If Not BufObj0(index + 0).StartsWith("*") Then
				Dim obj As String = BufObj0(index + 0)
				Dim obj2 As String = BufObj0(index + 7)
				Dim index3 As Integer = index
				index2 = index
				Do While BufObj0(index2) IsNot Nothing
					If obj = BufObj0(index2 + 0) Then
						' Marks every match, itself included, in the caller's array so the outer
						' loop skips later duplicates; the input array is changed in place.
						BufObj0(index2 + 0) = "*" & BufObj0(index2 + 0)
						Dim text As String = BufObj0(index2 + 7)
						' Strict greater-than keeps the earliest record when lengths are equal.
						If text.Length > obj2.Length Then
							obj2 = text
							index3 = index2
						End If
					End If
					index2 += 8
				Loop
				BufObj(countObj + 0) = BufObj0(index3 + 0).Replace("*", "")
				BufObj(countObj + 1) = BufObj0(index3 + 1)
				BufObj(countObj + 2) = BufObj0(index3 + 2)
				BufObj(countObj + 3) = BufObj0(index3 + 3)
				BufObj(countObj + 4) = BufObj0(index3 + 4)
				BufObj(countObj + 5) = BufObj0(index3 + 5)
				BufObj(countObj + 6) = BufObj0(index3 + 6)
				BufObj(countObj + 7) = BufObj0(index3 + 7)
				countObj += 8
			End If
			index += 8
		Loop
	End Sub
	Public ReadOnly Property Ret() As String()
		Get
			Return BufObj
		End Get
	End Property
End Class
