Imports System.Text.RegularExpressions
''' <summary>
''' Finds identifier assignments of the form "name InStr ::= { a(1) b(2) n }", including ones split
''' over lines, and expands each one into a record per named arc plus one for the final number.
''' </summary>
Public Class FolderMultInOne
  Private Shared InStr As Object
  Dim countObj As Integer = 0                         'счетчик строк
  Dim BufObj(10000) As String                         'отдельный Базовый буфер инфы
  
  Dim countFld As Integer = 0                         'счетчик строк для буфера Fld
  Dim BufFld(10000) As String                         'отдельный Базовый буфер инфы
  
  Dim countBas As Integer = 0                         'счетчик строк базового буфера
  Dim countBas1 As Integer = 0
  Dim BufBas1(10000) As String
     
  Dim ObjIdentRx0 As Regex                            ' ключик заполнения для секции объектной
  Dim ObjIdentRx1 As Regex                            'редактуру елемента с заголовкам объекта
  Dim ObjIdentRx2 As Regex                            'редактуру елемента с заголовкам объекта
  Dim PatternHead As String
  Dim PatternBraces As String
  Dim PatternFull As String
  Dim ObjIdentRx5 As Regex
  Dim strf1 As String
 
  Dim ArcNumberReg As Regex
  Dim strf2 As String
  
  Dim NumberBraceReg As Regex
  
  Dim BracesReg As Regex
  
  Dim tmp1 As String
  Dim tmp2 As String
  Dim tmp3 As String
  Dim tmp4 As String
  Dim tmp5 As String
  Dim i1 As Integer, i2 As Integer
  
  'конструктор 
  Public Sub New(ByVal BufBas() As String, ByVal InStr0 As String, ByVal RangeOfDat As Integer)
    
    InStr = InStr0
 
    countBas = RangeOfDat
    ObjIdentRx0 = New Regex(InStr)
    
    ObjIdentRx1 = New Regex("OBJECT[ ]+IDENTIFIER[ ]+:[ ]*:[ ]*=")
    ObjIdentRx2 = New Regex(":[ ]*:[ ]*=")
    
    ' Only one character before InStr is anchored, and single spaces must surround InStr and
    ' "::=". Example match: "foo OBJECT IDENTIFIER ::= { iso(1) org(3) 6 }".
    PatternHead = "[A-z,0-9] " + InStr + " ::= "
    PatternBraces = "\{ +([A-z,0-9,\-]+\([0-9]+\)+ +)+[0-9]+ +\}$"
    PatternFull = PatternHead + PatternBraces
    ObjIdentRx5 = New Regex(PatternFull)
    
    strf1 = "[(][0-9]+[)]"
    ArcNumberReg = New Regex(strf1)
    
    strf2 = "[0-9]+[ ]+[}]"
    NumberBraceReg = New Regex(strf2)
    
    BracesReg = New Regex(PatternBraces)
    
    Do While BufBas(countBas) IsNot Nothing
      
      tmp1 = BufBas(countBas)
      tmp1 = tmp1.Trim
      
      ' Lines with a double quote are skipped, so description text that mentions InStr is not
      ' taken.
      If ObjIdentRx0.IsMatch(tmp1) And tmp1.IndexOf(Chr(34)) = -1 Then       ' проверка строки на соответствие образцу не може вместить ""
        
        If ObjIdentRx5.IsMatch(tmp1) Then       'строка соответствующая условию
          
          BufBas1 = Pars(tmp1, BufBas1)
          countBas1 += 1
        Else
                        
          Dim tmp3 As Integer = 1
          ' Joins following lines until "}" appears, the buffer ends, or a line ends with a
          ' definition keyword. And binds tighter than Or, so tmp3 > 1 gates only the OBJECT-TYPE
          ' test.
          Do While tmp1.IndexOf("}") < 0 And BufBas(countBas + tmp3) IsNot Nothing
            
            tmp2 = BufBas(countBas + tmp3)
                        
            If tmp2.EndsWith("OBJECT-GROUP") Or tmp2.EndsWith("MODULE-COMPLIANCE") Or tmp2.EndsWith("NOTIFICATION-TYPE") Or tmp2.EndsWith("MODULE-IDENTITY") _
            Or tmp2.EndsWith("OBJECT-IDENTITY") Or tmp2.EndsWith("OBJECT IDENTIFIER") Or tmp2.EndsWith("NOTIFICATION-GROUP") Or tmp2.EndsWith("OBJECT-TYPE") And tmp3 > 1 Then
              
              Exit Do
            End If
            
            tmp1 = tmp1 + " " + tmp2
            tmp3 += 1
            
            If BufBas(countBas + tmp3) Is Nothing Then
              Exit Do
            End If
          Loop
                    
          'удаляется текст перед первым встречающимся вхождением OBJECT IDENTIFIER , ставиться пробел между ним и указаным в переменной InStr
          Dim i0 As Integer, i1 As Integer, i2 As Integer, firstStr As String, rndStr As String
                    
          i1 = tmp1.IndexOf(InStr)
          i2 = tmp1.IndexOf("::=")
          i0 = tmp1.Length
                    
          ' Rebuilds the line so exactly one space lies between InStr and "::=", as PatternHead
          ' requires.
          If i1 <> -1 And i2 <> -1 Then
            
            firstStr = tmp1.Substring(0, i1)
            rndStr = tmp1.Substring(i2, i0 - i2)
            
            tmp1 = firstStr + InStr + " " + rndStr
          End If
          
          If ObjIdentRx5.IsMatch(tmp1) Then       'строка соответствующая условию
          
            BufBas1 = Pars(tmp1, BufBas1)
            countBas1 += 1
        
          Else
                      
            ' Covers a name written on the line before the assignment.
            tmp1 = BufBas(countBas - 1) + " " + tmp1
                      
            If ObjIdentRx5.IsMatch(tmp1) Then       'строка соответствующая условию
            
              BufBas1 = Pars(tmp1, BufBas1)
              countBas1 += 1
            End If
          End If
        End If
        
      End If
                        
      countBas += 1
    Loop
    
    countBas = 0
  End Sub
  ''' <summary>
  ''' Reads field tmp1 at BracesReg, which every caller passes as exp. Example: "foo OBJECT
  ''' IDENTIFIER ::= { iso(1) org(3) dod(6) 1 }" gives "org ... ::= { iso 3 }" and "dod ... ::= {
  ''' org 6 }", then "foo ... ::= { dod 1 }".
  ''' </summary>
  Private Function Pars(ByVal exp As String, ByVal Buf() As String) As String()
    Dim rx1 As New Regex("_+")
    Dim rx4 As New Regex(" +")
    Dim [eNum] As Integer
   
   
    Dim ItemLines As String() = New String(100) {}
    Dim pos As Integer, lng As Integer
    
    pos = exp.IndexOf("{")
    lng = exp.Length - pos
    
    Dim Braced As String = exp.Substring(pos, lng).Replace("}", "").Replace("{", "").Replace("(", " ").Replace(")", "|").Replace(" ", "_")
    Dim Joined As String = rx1.Replace(Braced, " ").Trim

    'отбрасывается последний номер
    pos = Joined.LastIndexOf(" ")
    Dim Numbered As String = Joined.Substring(0, pos)
      
    'находятся и удаляются номера объектов
    Dim ArcPairs() As String = Regex.Split(Numbered, "[\|]")
    ' For "iso 1| org 3| dod 6|" the split on "|" keeps "parent number" pairs and the split on
    ' "digits|" keeps the names; name eNum+1 is paired with name eNum and its own number.
    Dim ArcNames() As String = Regex.Split(Numbered, "[0-9]+[\|]")
      
    [eNum] = 0
    ' An empty element ends the list; the first named arc gets no record of its own here. Each
    ' record takes the next BufBas1 slot; the caller steps past the last one.
    Do While ArcNames([eNum] + 1) <> ""
      ItemLines([eNum]) = ArcNames([eNum] + 1) + InStr + " ::= { " + ArcNames([eNum]) + ArcPairs([eNum] + 1).Substring(ArcNames([eNum] + 1).Length) + " }"
        
      ItemLines([eNum]) = rx4.Replace(ItemLines([eNum]), " ").Trim
        
      ' The standard root arcs iso, org, dod and internet get no record.
      If Not (ArcNames([eNum] + 1).Trim = "iso" Or ArcNames([eNum] + 1).Trim = "org" Or ArcNames([eNum] + 1).Trim = "dod" Or ArcNames([eNum] + 1).Trim = "internet") Then
        Buf(countBas1) = ItemLines([eNum])
        countBas1 += 1
  
        GatherFlds(ItemLines([eNum]))
      End If

      [eNum] += 1
    Loop

    ' Removing "(n)" and up to three "n }" parts leaves the last named arc and the final number,
    ' e.g. "dod" and "1".
    tmp2 = ArcNumberReg.Replace(exp, "")
    Dim str1 As String = tmp2.Replace("}", "").Trim
    pos = str1.LastIndexOf(" ")
    Dim str2 As String = str1.Substring(pos, str1.Length - pos)
           
    str1 = NumberBraceReg.Replace(tmp2, "", 3).Trim
    pos = str1.LastIndexOf(" ")
    Dim str3 As String = str1.Substring(pos, str1.Length - pos)
           
    tmp3 = BracesReg.Replace(tmp1, "").Trim
        
    'запись объекта {последний элемент}
    tmp3 = tmp3 + " {" + str3 + " " + str2 + " }"
        
    Buf(countBas1) = tmp3
  
    GatherFlds(tmp3)
  
    Return Buf
  End Function
  ''' <summary>
  ''' Writes an eight-slot record: name, "..", four empty slots, the brace contents, then an empty
  ''' slot. BufFld gets three entries: name, brace contents, empty. Example: "dod OBJECT IDENTIFIER
  ''' ::= { org 3 }" gives "dod" and "org 3".
  ''' </summary>
  Private Sub GatherFlds(ByVal exp As String)
    Dim namePos As Integer
    namePos = exp.IndexOf(InStr)
    BufObj(countObj) = exp.Substring(0, namePos).Trim.Replace(CStr(InStr), "OBJECT IDENTIFIER")
          
    BufFld(countFld) = BufObj(countObj)
    countObj += 1
    countFld += 1
    
    BufObj(countObj) = ".."
    countObj += 1
    
    BufObj(countObj) = ""
    countObj += 1
    BufObj(countObj) = ""
    countObj += 1
    BufObj(countObj) = ""
    countObj += 1
    BufObj(countObj) = ""
    countObj += 1
    
    'тип объекта Может иметь значение OBJECT IDENTIFIER
    Dim i1 As Integer = exp.IndexOf("{") + 1
    Dim i2 As Integer = exp.IndexOf("}")
    exp = exp.Substring(i1, i2 - i1).Trim
    BufObj(countObj) = exp
    
    BufFld(countFld) = exp
    countObj += 1
    countFld += 1
    
    BufFld(countFld) = ""
    countFld += 1
    
    BufObj(countObj) = ""
    countObj += 1
  End Sub
  
  ''' <summary>
  ''' Same merge as in Item: the part of BufObj0 before its first Nothing, then this object's
  ''' entries, in 50001 slots. The field keeps one Nothing slot, so it can be read again.
  ''' </summary>
  Default Public ReadOnly Property AddObj(ByVal BufObj0() As String) As String()
    Get
      
      Dim lng As Integer = 0
      Do While BufObj0(lng) IsNot Nothing
        lng += 1
      Loop
      
      Array.Resize(BufObj0, lng)
      
      Dim lng2 As Integer = 0
      Do While BufObj(lng2) IsNot Nothing
        lng2 += 1
      Loop
      
      Array.Resize(BufObj, lng2 + 1)
      
      Dim BufObj00(50000) As String
      BufObj0.CopyTo(BufObj00, 0)
      BufObj.CopyTo(BufObj00, lng)
      
      Return BufObj00
    End Get
  End Property
  Public ReadOnly Property AddFld(ByVal BufFld0() As String) As String()
    Get
      
      Dim lng As Integer = 0
      Do While BufFld0(lng) IsNot Nothing
        lng += 1
      Loop
      
      Array.Resize(BufFld0, lng)
      
      Dim lng2 As Integer = 0
      Do While BufFld(lng2) IsNot Nothing
        lng2 += 1
      Loop
      
      Array.Resize(BufFld, lng2 + 1)
      
      Dim BufFld00(10000) As String
      BufFld0.CopyTo(BufFld00, 0)
      BufFld.CopyTo(BufFld00, lng)
      Return BufFld00
    End Get
  End Property
  Public ReadOnly Property RetTxt() As String()
    Get
      Return BufBas1
    End Get
       
  End Property
End Class
