''' <summary>
''' Scans a line buffer from a given start index and, for each line accepted by Metod.TestIfObject,
''' collects that object's clauses into fixed-size string buffers. GatherItems reads forward from
''' the shared cursor countBas and appends eight BufObj slots per object: name, SYNTAX, UNITS,
''' access, STATUS, DESCRIPTION, the braced parent value and a closing "7  OID" tag. Names ending in
''' Entry or Table also go to BufFld, with their braced value and an empty separator. Every header
''' line goes to BufBas1. RetTxt, AddObj and AddFld hand these buffers out once the constructor has
''' filled them.
''' </summary>
Public Class Item
  ''' <summary>
  ''' Shared by all Item instances, so each constructor replaces the text that every instance then
  ''' uses.
  ''' </summary>
  Private Shared InStr As Object
      
  Dim countBas As Integer = 0                         'счетчик строк
  Dim BufBas(10000) As String                         'Базовый буфер инфы
    
  Dim countBas1 As Integer = 0                        'счетчик строк      
  Dim BufBas1(10000) As String                        'Базовый буфер инфы из которого будут удаленны все ненужные данные
  
  Dim countObj As Integer = 0
  Dim BufObj(50000) As String                         'переменная должна иметь массив в 50000 строк
  Dim countFld As Integer = 0
  Dim BufFld(10000) As String                         'массив в 10000 строк это  границы объектная и полевая перем
  Dim tmp1 As String
  Dim tmp2 As String
    
  Public Sub New(ByVal BufBas0() As String, ByVal InStr0 As String, ByVal RangeOfDat As Integer)
    
    InStr = InStr0
    BufBas = BufBas0
    
    countBas = RangeOfDat
    
    ' The scan ends at the first Nothing slot; GatherItems moves countBas itself, so only rejected
    ' lines are stepped here.
    Do While BufBas(countBas) IsNot Nothing
                      
      tmp1 = BufBas(countBas)
      
      If Metod.TestIfObject(BufBas, InStr, countBas) Then
        GatherItems()
      
      Else
        countBas += 1
      End If
    Loop
    
  End Sub
  Private Sub GatherItems()
    
    Dim blItem As Boolean = True
    Dim vl As Integer = 0
    Dim isFld As Boolean = False
    
    ' For a header "abcTable " + InStr this gives "abcTable", the name kept in BufObj and, for
    ' tables and entries, in BufFld.
    Dim tmp9 As String = tmp1.Replace(CStr(" " + InStr), "").Trim()  ' тут удаляется пробел и  название пер установленное в InStr
    BufObj(countObj) = tmp9  ' имя элемента записывается в bufObj
    BufBas1(countBas1) = tmp1
    countObj += 1
    countBas1 += 1
                  
    If tmp9.EndsWith("Entry") Or tmp9.EndsWith("Table") Then
            
      isFld = True
      BufFld(countFld) = tmp9
      countFld += 1
      
    End If
    
    'SYNTAX
    blItem = True
    ' Each clause search saves the cursor in vl. If a line with "::=" comes first, the clause
    ' counts as absent, its slot gets a default and the cursor returns to vl, so the next clause
    ' is searched from the same place.
    vl = countBas
    
    ' The test runs on the line already in tmp1 before reading, so each search starts with the
    ' last line the previous search read.
    Do While tmp1.TrimStart().StartsWith("SYNTAX") = False
      
      tmp1 = BufBas(countBas)
      countBas += 1
      
      If tmp1.IndexOf("::=") >= 0 Then
        blItem = False
      
        Exit Do
      End If
    Loop
    
    If blItem Then
                                  
      BufObj(countObj) = tmp1.Replace("SYNTAX", "").TrimStart()
      
      ' A braced SYNTAX, such as an enumeration spread over several lines, is joined with single
      ' spaces up to the line holding "}".
      If tmp1.IndexOf("{") >= 0 Then
        
        Do While tmp1.IndexOf("}") < 0
          
          tmp1 = BufBas(countBas)
          countBas += 1
          BufObj(countObj) = BufObj(countObj) + " " + tmp1.TrimStart()
        Loop
      End If
    Else
      BufObj(countObj) = ""
      countBas = vl
    End If
    
    countObj += 1
    
    'UNITS
    blItem = True
    vl = countBas
    
    Do While tmp1.TrimStart().StartsWith("UNITS") = False
      
      tmp1 = BufBas(countBas)
      countBas += 1
      
      If tmp1.IndexOf("::=") >= 0 Then
        blItem = False
        
        Exit Do
      End If
    Loop
    
    If blItem Then
      
      BufObj(countObj) = tmp1
    Else
      ' An absent UNITS clause gets a placeholder clause with an empty quoted value, not an empty
      ' slot.
      BufObj(countObj) = "    UNITS      """""
      countBas = vl
    End If
    
    countObj += 1
              
    'MAX-ACCESS
    'ACCESS
    blItem = True
    vl = countBas
    
    Do While tmp1.TrimStart().StartsWith("MAX-ACCESS") = False And tmp1.TrimStart().StartsWith("ACCESS") = False
      
      tmp1 = BufBas(countBas)
      countBas += 1
      
      If tmp1.IndexOf("::=") >= 0 Then
        blItem = False
        
        Exit Do
      End If
    Loop
    
    If blItem Then
      
      BufObj(countObj) = tmp1
    Else
      BufObj(countObj) = ""
      countBas = vl
    End If
    
    countObj += 1
    
    'STATUS
    blItem = True
    vl = countBas
    
    Do While tmp1.TrimStart().StartsWith("STATUS") = False
      
      tmp1 = BufBas(countBas)
      countBas += 1
      
      If tmp1.IndexOf("::=") >= 0 Then
        blItem = False
        
        Exit Do
      End If
    Loop
    
    If blItem Then
      
      BufObj(countObj) = tmp1
    Else
      BufObj(countObj) = ""
      countBas = vl
    End If
    
    countObj += 1
              
    'DESCRIPTION
    blItem = True
    vl = countBas
    
    Do While tmp1.TrimStart().StartsWith("DESCRIPTION") = False
      
      tmp1 = BufBas(countBas)
      countBas += 1
      
      If tmp1.IndexOf("::=") >= 0 Then
        blItem = False
        
        Exit Do
      End If
    Loop
    
    If blItem Then
      BufObj(countObj) = tmp1.TrimStart()
            
      ' Lines are joined until one ends with a double quote, which closes the quoted text.
      Do While tmp1.TrimEnd().EndsWith("""") = False
        
        tmp1 = BufBas(countBas)
        countBas += 1
        BufObj(countObj) = BufObj(countObj) + " " + tmp1.TrimStart()
      Loop
      
      ' Drops the first 12 characters, the keyword and the space after it: DESCRIPTION "Up time"
      ' becomes "Up time" in quotes.
      BufObj(countObj) = BufObj(countObj).Substring(12, BufObj(countObj).Length - 12)
    Else
      BufObj(countObj) = ""
      countBas = vl
    End If
    
    countObj += 1
        
    '::= {
    blItem = True
    vl = countBas
    Dim nko As Integer = 0
    tmp1 = BufBas(countBas)
                  
    Do While tmp1.IndexOf("::= {") < 0
      
      tmp1 = BufBas(countBas)            
      
      ' A line holding InStr after the first pass means the next object header was reached without
      ' "::= {", so the value is absent; nko lets the starting line through.
      If tmp1.IndexOf(InStr) >= 0 And nko > 0 Then
        
        blItem = False
        Exit Do
      Else
        nko += 1
      End If
      
      countBas += 1
      
      ' Reaching the end of the buffer also counts as absent and rewinds the cursor.
      If BufBas(countBas) Is Nothing Then    
        
        blItem = False
        Exit Do
      End If
    Loop
    
    If blItem Then
      
      ' "::= { abcEntry 1 }" gives "abcEntry 1", the parent name and arc number.
      tmp9 = tmp1.Replace("::= {", "").Replace("}", "").Trim()
      BufObj(countObj) = tmp9
      
      If isFld Then
        BufFld(countFld) = tmp9
        countFld += 1
        BufFld(countFld) = ""
        countFld += 1
      End If
    Else
      BufObj(countObj) = ""
      countBas = vl
    End If
    
    countObj += 1
    
    'последний элемент это тип переменной
    BufObj(countObj) = "7  OID"
    countObj += 1
  End Sub

  ''' <summary>
  ''' Holds one header line per gathered object from index 0, the rest Nothing.
  ''' </summary>
  Public ReadOnly Property RetTxt() As String()
    Get
      
      Return BufBas1
    End Get
  End Property
  ''' <summary>
  ''' Returns a new array of 50001 slots: the part of BufObj0 before its first Nothing, then this
  ''' object's entries. BufObj is cut to its used length and one Nothing slot in place, so it can be
  ''' read again; the caller's array is left as it was.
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
  ''' <summary>
  ''' Same merge as AddObj for the field buffer, into 10001 slots; BufFld is cut to its used length
  ''' plus one Nothing slot.
  ''' </summary>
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
End Class
