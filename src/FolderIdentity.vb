''' <summary>
''' Records MODULE-IDENTITY and OBJECT-IDENTITY nodes as eight-slot records, and each name and
''' parent in BufFld. Each instance has its own arrays and writes from slot 0.
''' </summary>
Public Class FolderIdentity

    Private BufFld(10000) As String
    Private BufObj(10000) As String
    Private BufBas(10000) As String

    Private CntObj As Integer = 0
    Private CntFld As Integer = 0
    Private CntBas As Integer = 0

    Private tmp1 As String

    Public Sub New(ByVal BufBas1() As String)
        ' BufBas now refers to the caller's array itself.
        BufBas = BufBas1
        While BufBas(CntBas) IsNot Nothing
            tmp1 = BufBas(CntBas)
            tmp1 = tmp1.TrimStart()
            If tmp1.EndsWith("MODULE-IDENTITY") Then
                IdentityFld("MODULE-IDENTITY")
                CntBas += 1
            ElseIf tmp1.EndsWith("OBJECT-IDENTITY") Then
                IdentityFld("OBJECT-IDENTITY")
                CntBas += 1
            Else
                CntBas += 1
            End If

        End While
    End Sub

    Private Sub IdentityFld(ByVal replStr As String)
        Dim found As Boolean = True
        Dim k As Integer
        BufObj(CntObj) = tmp1.Replace(replStr, "").Trim()
        BufFld(CntFld) = BufObj(CntObj)
        CntObj += 1
        CntFld += 1

        BufObj(CntObj) = ".."
        CntObj += 1
        BufObj(CntObj) = ""
        CntObj += 1

        BufObj(CntObj) = ""
        CntObj += 1

        BufObj(CntObj) = ""
        CntObj += 1
        BufObj(CntObj) = ""
        CntObj += 1
        found = True
        k = CntBas
        ' Scans from the header line to the first line starting with "::= {" and leaves CntBas on
        ' it. That exact text relies on DelEmpLin having collapsed runs of spaces. At the end of
        ' data, or at a line containing OBJECT-TYPE past its first character, the scan gives up,
        ' leaves the parent slot empty and rewinds CntBas to the header. The caller steps past
        ' either line.
        While tmp1.TrimStart.StartsWith("::= {") = False
            tmp1 = BufBas(CntBas)
            CntBas += 1
            If tmp1 Is Nothing OrElse tmp1.IndexOf("OBJECT-TYPE") > 0 Then
                found = False
                Exit While
            End If
        End While

        If found Then
            ' For example, "::= { b 3 }" gives the parent "b 3".
            BufObj(CntObj) = tmp1.Replace("::= {", "").Replace("}", "").Trim()
            BufFld(CntFld) = BufObj(CntObj)
            CntBas -= 1
        Else
            BufObj(CntObj) = ""
            CntBas = k
        End If

        CntObj += 1
        CntFld += 1
        BufObj(CntObj) = ""
        CntObj += 1
        BufFld(CntFld) = ""
        CntFld += 1
    End Sub

    ''' <summary>
    ''' Unlike Folder.AddObj, the passed array is copied whole, so any Nothing slots it holds end up
    ''' before these records. The result ends with one extra Nothing slot, and the field keeps one
    ''' after its filled part, so it can be read again.
    ''' </summary>
    Public ReadOnly Property Add(ByVal BufObj() As String) As String()
        Get

            Dim i As Integer = BufObj.Length
            Dim j As Integer = 0

            While Me.BufObj(j) IsNot Nothing
                j += 1
            End While
            Array.Resize(Me.BufObj, j + 1)

            Dim BufObj1(i + j) As String
            BufObj.CopyTo(BufObj1, 0)
            Me.BufObj.CopyTo(BufObj1, i)
            Return BufObj1
        End Get

    End Property

    ''' <summary>
    ''' Works like Add but for BufFld.
    ''' </summary>
    Public ReadOnly Property AddFld(ByVal BufFld() As String) As String()
        Get

            Dim i As Integer = BufFld.Length
            Dim j As Integer = 0

            While Me.BufFld(j) IsNot Nothing
                j += 1
            End While
            Array.Resize(Me.BufFld, j + 1)

            Dim BufFld1(i + j) As String
            BufFld.CopyTo(BufFld1, 0)
            Me.BufFld.CopyTo(BufFld1, i)
            Return BufFld1
        End Get

    End Property

End Class
