Option Strict Off
Option Explicit On

''' <summary>
''' Selection sort of 8-slot records by OID key into RetBufMan. Records whose OID is "?" or starts
''' with "!" are left out.
''' </summary>
Public Class Sort
    Dim RetBufMan(50000) As String
    Dim i As Integer
    Dim r As Integer = 7

    Dim cntExclude As Long = 0

    Sub New(ByVal BufMan() As String)
        Dim minKey As String
        Dim key As String
        Dim posuv As Integer
        Dim pomocna As String

        '''''sortiraj linije u BufObj vezane za mib''''''
        While 1 > 0
            i = 7
            ' "aaa" means nothing picked. Every key starts with "_", which orders before "a".
            minKey = "aaa"
            While BufMan(i) IsNot Nothing

                key = BufMan(i)
                If key = "?" Or key.StartsWith("!") Then
                    ' Every round sees the excluded records again; only the first counts them.
                    If r = 7 Then cntExclude += 1
                Else
                    'iako je sve obuhvaceno u prethodnom trebao sam paziti i na ovo.....uvijet -
                    'tehnicka greska- dodao _ na pocetak a na kraj doadao * zasto zato sto nije
                    'jednoznakovni uvijet jer prepoznaje brojeve..meni se cini da ovdje ne bi 
                    'mogla bit nikakva dvojba....ja sam uradio dovoljno mogu svim ostalim slucajevima
                    'vidio sam da i svi ostali to rade nema zasto ja ne bih uz sve 
                    'moguce priznate slucajnosti...

                    key.Replace(".", "_")

                    'ovo mislim da radi....Obuhvaca od prvog tekst do brojke - ne znam zasto cu stavio linije iznad

                    '' prvi _ indeks
                    Dim pozicija As Integer
                    Dim offset As Integer
                    Dim pomo As String
                    Dim keyLen As Integer

                    ' The key's last segment is right-padded with zeros to 10 characters, e.g.
                    ' "1_3_6_1_2" gives "_1_3_6_1_200000000".
                    key = "_" + key

                    pozicija = key.LastIndexOf("_")
                    keyLen = key.Length
                    offset = keyLen - pozicija
                    pomo = key.Substring(pozicija, offset)
                    pomo = pomo.PadRight(10, "0"c)
                    key = key.Substring(0, pozicija) + pomo

                    pomocna = key

                    ''''''

                    If pomocna < minKey And BufMan(i - 1).EndsWith("*") = False And BufMan(i - 1).EndsWith("?") = False Then
                        ' Only a strictly smaller key wins, so equal keys keep file order.
                        minKey = pomocna
                        posuv = i
                    End If
                End If
                i += 8
            End While

            If minKey = "aaa" Then
                Exit Sub
            Else
                RetBufMan(r) = BufMan(posuv)
                RetBufMan(r - 1) = BufMan(posuv - 1)
                RetBufMan(r - 2) = BufMan(posuv - 2)
                RetBufMan(r - 3) = BufMan(posuv - 3)
                RetBufMan(r - 4) = BufMan(posuv - 4)
                RetBufMan(r - 5) = BufMan(posuv - 5)
                RetBufMan(r - 6) = BufMan(posuv - 6)
                RetBufMan(r - 7) = BufMan(posuv - 7)
                ' The "*" marks the record as taken for later rounds and stays in the caller's
                ' BufMan, after the copy.
                BufMan(posuv - 1) += "*"
                r += 8
            End If
        End While
    End Sub

    ReadOnly Property RetEcludeCount() As Long
        Get
            Return cntExclude
        End Get
    End Property

    ReadOnly Property Ret() As String()
        Get
            Return RetBufMan
        End Get
    End Property
End Class
