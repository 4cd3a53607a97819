Imports System.IO
Imports System.Text.RegularExpressions
''' <summary>
''' Reads the module names named after FROM in the import section and maps each one to a file under
''' AppPath\Mibs.
''' </summary>
Public Class Imp
  Private Shared InStr As Object
  
  Dim countBas As Integer = 0                         'счетчик строк
  Dim BufBas(10000) As String                         'Базовый буфер инфы
    
  Dim countFld As Integer = 0
  Dim BufFld(10000) As String                         'массив в 10000 строк это  границы объектная и полевая перем 
  
  Dim countImp As Integer = 0
  Dim BufImp(100) As String
  
  Dim BufExt(10000) As String
  
  Dim tmp1 As String
  Dim tmp2 As String
    
  Dim AppPath As String

  Public Sub New(ByVal BufBas0() As String, ByVal InStr0 As String, ByVal AppPath0 As String)
    
    AppPath = AppPath0
        
    InStr = InStr0
    BufBas = BufBas0
           
    Do While BufBas(countBas) IsNot Nothing
      
      tmp1 = BufBas(countBas)
      tmp1 = tmp1.TrimStart()
     
      ' Only the first line containing InStr starts the scan; later lines are not looked at.
      If tmp1.IndexOf(InStr) >= 0 Then
        FindImpMibFiles()
                
        Exit Do
      Else
        countBas += 1
      End If
    Loop
  End Sub

  Private Sub FindImpMibFiles()
    
    ' The first pass re-reads the InStr line, so a FROM on that line is caught, even when the line
    ' also holds ";". The line with ";" is handled before the loop ends.
    Do
      tmp1 = BufBas(countBas)

      Dim tmp2 As Integer = tmp1.IndexOf("FROM")
      If tmp2 >= 0 Then
        ' For example "FROM X-MIB;" gives "X-MIB".
        BufImp(countImp) = tmp1.Substring(tmp2 + 4).Replace(";", "").Trim()

        countImp += 1
      End If

      countBas += 1
    Loop While tmp1.IndexOf(";") = -1
  End Sub

  Private Function getImpMib(ByVal AppPath As String) As String()
    Dim Path0 As String = AppPath + "\Mibs\"
    Dim svMib As String
    Dim tmpImp As String, CycleResult As String
    
    Dim index As Integer
    Do While BufImp(index) IsNot Nothing
      
      svMib = Path0 + BufImp(index)
      
      tmpImp = BufImp(index)
      
      ' A name is first tried as a file name as written. Failing that, every *.mib file is
      ' searched, and the entry becomes the matching file name or "file not found <name>", which
      ' a later read keeps.
      If My.Computer.FileSystem.GetFileInfo(svMib).Exists = False And tmpImp.StartsWith("file not found") = False Then   'файл *.mib не найден, начинаю цикл перебора файлов
        CycleResult = CycleMib(Path0, tmpImp)
        BufImp(index) = CycleResult
      End If
      index += 1
    Loop
    
    Return BufImp
  End Function

  Public ReadOnly Property RetImpMib() As String()
    Get

      ' Each read checks the names again; a "file not found" entry is kept as it is.
      BufImp = getImpMib(AppPath)

      Return BufImp
    End Get
  End Property
  ''' <summary>
  ''' Merges the resolved names after the part of BufImp0 before its first Nothing, into 10001
  ''' slots. BufImp keeps one Nothing slot, so it can be read again.
  ''' </summary>
  Default Public ReadOnly Property AddImpMib(ByVal BufImp0() As String) As String()
    Get

      BufImp = getImpMib(AppPath)

      Dim lng As Integer = 0
      Do While BufImp0(lng) IsNot Nothing
        lng += 1
      Loop

      Array.Resize(BufImp0, lng)

      Dim lng2 As Integer = 0
      Do While BufImp(lng2) IsNot Nothing
        lng2 += 1
      Loop

      Array.Resize(BufImp, lng2 + 1)

      Dim BufImp00(10000) As String
      BufImp0.CopyTo(BufImp00, 0)
      BufImp.CopyTo(BufImp00, lng)

      Return BufImp00
    End Get
  End Property
  
  ''' <summary>
  ''' Searches only the top folder and returns the file name without its path. The first file that
  ''' defines the module wins.
  ''' </summary>
  Public Function CycleMib(ByVal Path As String, ByVal OldMibName As String) As String
    Dim dirInfo As DirectoryInfo
    Dim subFile As FileInfo
    Dim file As FileInfo()
    
    Dim mask As String = "*.mib"
    
    dirInfo = New DirectoryInfo(Path)

    file = dirInfo.GetFiles(mask, SearchOption.TopDirectoryOnly)

    For Each subFile In file
            
      If SerchMibDef(subFile.FullName, OldMibName) Then
        
        Return subFile.Name
      End If
    Next
    
    Return "file not found " & OldMibName
  End Function

  'Метод делает поиск в mib файле Определения той мибы которая был найдена в mib файле с НОВЫМ именем. Если сравнение успешно то находится нужный файл и функция вернет TRUE
  Private Function SerchMibDef(ByVal MibPath As String, ByVal MibName As String) As Boolean
    ' Matches a trimmed line such as "X-MIB DEFINITIONS ::= BEGIN", with spaces allowed around the
    ' colons. Requiring a space after the name keeps "X-MIB-EXT" from matching "X-MIB".
    Dim pattern As String = "^" + MibName + "[ ]+DEFINITIONS[ ]+:[ ]*:[ ]*=[ ]+BEGIN[ ]*"
    Dim rx As New Regex(pattern)
    
    Using sr As StreamReader = File.OpenText(MibPath)     'открывается файл мибы
      Dim line As String
      
      Do While sr.EndOfStream = False   'построчного чтение файла
        line = sr.ReadLine
        line = line.Trim
        
        If rx.IsMatch(line) Then
          sr.Close()
          
          Return True     'если нашел то поиск прекращается
        End If
      Loop
      
      sr.Close()
      
    End Using
    
    Return False
  End Function

End Class
