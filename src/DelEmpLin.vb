''' <summary>
''' Reads a text file and keeps a cleaned copy of each line that still holds content once any "--"
''' comment is cut off. The copies are packed from slot 0, so the first Nothing ends the data.
''' Quoted text spanning several lines is joined into one slot. The constructor also records the
''' slot after the first stored line with a semicolon and no quote; RetRangeOfDat returns that slot
''' and Ret returns the array.
''' </summary>
Public Class DelEmpLin

    Private RangeOfDat As Integer = 0
    Private countBas As Integer = 0
    Private BufBas(50000) As String

    Private NonMibCharReg As New System.Text.RegularExpressions.Regex("[^A-z,0-9,\.,{,},;,(,),\[,\],:,=,\-,\""]")
    Private LeadingDashReg As New System.Text.RegularExpressions.Regex("^\-+")
    Private SpaceRunReg As New System.Text.RegularExpressions.Regex(" +")
    Private EscapedSpaceRunReg As New System.Text.RegularExpressions.Regex("\ +")
    Private EmptLinReg As New System.Text.RegularExpressions.Regex("[A-z,0-9,{,},;,(,),\[,\],:,=,-,\""]")

    Private M As System.Text.RegularExpressions.Match
    Private tmp1, tmp2 As String
    Private poz, add As Integer
    Public Sub New(ByVal MibPath As String, ByVal imp As Boolean)

        ' add is 1 when the next line starts a new slot, and 0 while an open quote is being
        ' joined.
        add = 1

        ' If the file is missing, every slot stays Nothing and RangeOfDat stays 0.
        If My.Computer.FileSystem.GetFileInfo(MibPath).Exists Then

            Using sr As IO.StreamReader = IO.File.OpenText(MibPath)

                'Исключение пустых строк
                While sr.EndOfStream = False

                    If add = 0 Then
                        tmp1 += " " + sr.ReadLine()
                    ElseIf add = 1 Then
                        tmp1 = sr.ReadLine()
                    End If

                    poz = tmp1.IndexOf("--")

                    If poz >= 0 Then
                        tmp1 = tmp1.Substring(0, poz)
                    End If

                    ' The test runs on the uncleaned text. A line that is empty or only spaces
                    ' after the comment cut fails it, is not stored and takes no slot.
                    M = EmptLinReg.Match(tmp1)

                    tmp2 = NonMibCharReg.Replace(tmp1, " ").Trim()
                    tmp2 = LeadingDashReg.Replace(tmp2, " ").Trim()
                    ' For example, "  foo   OBJECT-TYPE  " becomes "foo OBJECT-TYPE", the
                    ' single-space form that later exact-text checks such as "::= {" rely on.
                    tmp2 = SpaceRunReg.Replace(tmp2, " ").Trim()
                    tmp2 = EscapedSpaceRunReg.Replace(tmp2, " ").Trim()

                    If M.Success Then
                        BufBas(countBas) = tmp2

                        ' A stored line that opens with a quote sets add to 0. Later lines are
                        ' then appended to tmp1 after a space and keep overwriting the same slot
                        ' until one ends with a quote.
                        If tmp2.StartsWith(Chr(34)) Then
                            add = 0
                        End If

                        If tmp2.EndsWith(Chr(34)) Then
                            add = 1
                        End If

                        If RangeOfDat = 0 Then
                            ' Example: if slot 3 is the first to hold ";" without a quote,
                            ' RangeOfDat becomes 4; it stays 0 when no such line exists.
                            If (BufBas(countBas).IndexOf(";") > -1 And BufBas(countBas).IndexOf(Chr(34)) = -1) Then
                                RangeOfDat = countBas + 1
                            End If
                        End If

                        countBas += add

                    End If
                End While
                countBas = 0
                sr.Close()
            End Using

        End If
    End Sub

    Public ReadOnly Property Ret() As String()
        Get
            Return BufBas
        End Get

    End Property
    Public ReadOnly Property RetRangeOfDat() As Integer
        Get
            Return RangeOfDat
        End Get
    End Property
End Class
