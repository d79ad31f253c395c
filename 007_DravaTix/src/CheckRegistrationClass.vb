''' <summary>
''' Decides whether the program runs as registered by reading a two-line name and key file and
''' checking the key against either the CheckMasterKey rules or arithmetic that ties the key to the
''' name. CheckValidKey goes through CheckEAMKey, which reads the file, calls ValidKey (which tries
''' CheckMasterKey first) and stores UserName on success. WriteKey writes the same file.
''' IsFullVersion instead tests for a marker file and caches its answer. CheckInstallDate counts
''' days since a tracking file was created, creating it on first use. The constructor makes the
''' shared KeyPath absolute, so the instance methods rely on it.
''' </summary>
Public Class CheckRegistrationClass
  Public Shared UserName As String
  Private Const GOTDKEY_Version As String = "2.3.2"
  Private Const GOTDKEY As String = "EAM-0000-GOTD-PLACEHOLDER"
  Public Const LITE_Version As Boolean = False

  ''' <summary>
  ''' Each path carries a {CommonApplicationData} token for GlobalDefinitions.Util.GetAbsolutePath.
  ''' KeyPath is resolved in place by the constructor, while the other paths are resolved at each
  ''' use.
  ''' </summary>
  Public Shared KeyPath As String = "{CommonApplicationData}\Easy audio mixer 2\reg.dat"
  Public Shared InstallCheckPath As String = "{CommonApplicationData}\Easy audio mixer 2\pathcheck2.dat"
  Public Shared RegCheckPath As String = "{CommonApplicationData}\Easy audio mixer 2\regchk.dat"
  Public Shared RegLink As String = "http://www.vendor.example/registerEAM"

  ''' <summary>
  ''' A value of 0 means the file is not yet checked, 1 means not full and 2 means full. The file
  ''' test therefore runs once per process, so a marker file added later is only seen after a
  ''' restart.
  ''' </summary>
  Private Shared CachedFullVersion As Integer = 0
  Public Shared ReadOnly Property IsFullVersion() As Boolean
    Get
      If CachedFullVersion > 0 Then
        Return CachedFullVersion > 1
      End If
      Dim sPath As String
      sPath = GlobalDefinitions.Util.GetAbsolutePath(RegCheckPath, False)
      If System.IO.File.Exists(sPath) Then
        CachedFullVersion = 2
        Return True
      Else
        CachedFullVersion = 1
        Return False
      End If
    End Get
  End Property


  ''' <summary>
  ''' Passing False means the older program's key file is never copied from here.
  ''' </summary>
  Public Function CheckValidKey() As Boolean

    Return CheckEAMKey(False)

  End Function

  ''' <summary>
  ''' Writes the name and the key on two lines, which is the layout CheckEAMKey accepts. The key is
  ''' not validated, and the folder is not created here. Any exception returns False.
  ''' </summary>
  Public Function WriteKey(ByVal Name As String, ByVal Key As String) As Boolean

    Dim sTemp As String
    Try
      sTemp = Name & vbNewLine & Key
      System.IO.File.WriteAllText(KeyPath, sTemp)
      ' UserName is set even though the key has not been checked.
      UserName = Name
      Return True
    Catch ex As Exception
      Return False
    End Try

  End Function

  Public Shared Function CheckInstallDate() As Integer

    'If file does not exist then make it
    Dim sPathCheck As String
    sPathCheck = GlobalDefinitions.Util.GetAbsolutePath(InstallCheckPath, False)

    ' The first call creates the folder and the file, so the file's creation time marks the first
    ' run. Its contents are never read.
    If Not System.IO.File.Exists(sPathCheck) Then
      System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(sPathCheck))
      System.IO.File.WriteAllText(sPathCheck, "SettingsPath")
    End If

    Dim dCreateDate As Date
    Dim ts As TimeSpan
    Try
      dCreateDate = System.IO.File.GetCreationTime(sPathCheck)
      ts = Date.Now.Subtract(dCreateDate)
      ' Days are whole days, so 36 hours gives 1 and a clock set back gives a negative value. Any
      ' failure reading the time returns 0.
      Return ts.Days
    Catch ex As Exception
      Return 0
    End Try

  End Function

  ''' <summary>
  ''' The key file must hold exactly two lines, name and key. When GetEam1Key is True and the check
  ''' fails, the older program's key is copied over KeyPath and checked once more with False, so the
  ''' recursion stops after one retry.
  ''' </summary>
  Private Function CheckEAMKey(ByVal GetEam1Key As Boolean) As Boolean

    If System.IO.File.Exists(KeyPath) Then
      Dim sFileLines() As String
      Try
        sFileLines = System.IO.File.ReadAllLines(KeyPath)
      Catch ex As Exception
        MsgBox("Error reading file" & vbNewLine & KeyPath, MsgBoxStyle.Critical, "Error")
        Return False
      End Try

      ' A third line, even a blank one, makes Count 3 and the file is rejected.
      If sFileLines.Count = 2 Then
        Dim sName As String = sFileLines(0)
        Dim sKey As String = sFileLines(1)

        If ValidKey(sName, sKey) Then
          UserName = sName
          Return True
        End If
      End If
    End If

    If GetEam1Key = True Then
      If CopyEAM1Key() Then
        Return CheckEAMKey(False)
      End If
    End If
    Return False
  End Function

  ''' <summary>
  ''' A key that passes CheckMasterKey is accepted for any name. Otherwise the key needs four
  ''' dash-separated groups starting with eam in any case. Only the digits of groups 2 to 4 count,
  ''' and they must fit the name's length and character codes. Every Exit Function and every error
  ''' returns the default False.
  ''' </summary>
  Public Function ValidKey(ByVal Regname As String, ByVal Key As String) As Boolean

    If CheckMasterKey(Key) Then
      Return True
    End If

    Dim sPattern, SourceCount, KeyMod As Integer
    Dim TotalCharValue As Double
    Dim i As Integer
    Dim sKeyParts() As String

    ' If a group has no digits, RemoveHex gives "" and the conversion to Integer fails. Control
    ' then jumps to ErrorExit, which returns False.
    On Error GoTo ErrorExit

    sKeyParts = Split(Key, "-")
    If UBound(sKeyParts) <> 3 Then
      Exit Function
    End If

    If LCase(sKeyParts(0)) <> "eam" Then
      Exit Function
    End If

    sPattern = RemoveHex(sKeyParts(1))
    SourceCount = RemoveHex(sKeyParts(2))
    KeyMod = RemoveHex(sKeyParts(3))

    'find out if key matches the pattern
    Dim iLen As Integer
    iLen = Val(SourceCount)
    ' The division is floating point, so group 2 digits 12 with group 3 digits 4 require a name
    ' three characters long. A group 3 of 0 gives Infinity or NaN, which never matches the length,
    ' so no error is raised.
    If Len(Regname) <> (sPattern / iLen) Then
      Exit Function
    End If

    For i = 1 To Len(Regname)
      TotalCharValue = TotalCharValue + Asc(Mid(Regname, i, 1))
    Next
    ' The sum of the character codes must equal group 4 divided by half of group 3. With group 3
    ' equal to 4, group 4 must be exactly twice the sum.
    If TotalCharValue <> (KeyMod / (iLen / 2)) Then
      Exit Function
    End If
    Return True

ErrorExit:
  End Function

  ''' <summary>
  ''' Keeps only the characters that IsNumeric accepts one at a time, so "A1B2" gives "12" and an
  ''' input with no digits gives "".
  ''' </summary>
  Public Function RemoveHex(ByVal HexString As String) As String

    Dim i As Integer
    Dim OutString As String = ""

    For i = 1 To Len(HexString)
      If IsNumeric(Mid(HexString, i, 1)) Then
        OutString = OutString + Mid(HexString, i, 1)
      End If
    Next

    Return OutString

  End Function

  ''' <summary>
  ''' Needs five groups, the first exactly "EAM" (case-sensitive, unlike ValidKey) and the other
  ''' four exactly five characters each. Each later group has its own digit rule, and non-digit
  ''' characters are skipped in those sums and products. An exception returns the default False.
  ''' </summary>
  Public Function CheckMasterKey(ByVal Key As String) As Boolean

    Dim wAr() As String
    Dim i, iVal As Integer

    Try

      wAr = Split(Key, "-")

      If wAr.Count <> 5 Then
        Return False
      End If

      If wAr(0) <> "EAM" Then
        Return False
      End If

      For i = 1 To 4
        If Len(wAr(i)) <> 5 Then
          Return False
        End If
      Next

      If Left(wAr(1), 1) <> "M" Then
        Return False
      End If

      iVal = 0
      For i = 0 To 4
        If IsNumeric(wAr(2)(i)) Then
          iVal = iVal + Val(wAr(2)(i))
        End If
      Next
      If iVal <> 15 Then
        Return False
      End If

      iVal = 0
      For i = 0 To 4
        If IsNumeric(wAr(3)(i)) Then
          iVal = iVal + Val(wAr(3)(i))
        End If
      Next
      If iVal <> 9 Then
        Return False
      End If

      ' The product starts at 1, so any zero digit gives 0 and fails the test. A group with no
      ' digits leaves the product at 1.
      iVal = 1
      For i = 0 To 4
        If IsNumeric(wAr(4)(i)) Then
          iVal = iVal * Val(wAr(4)(i))
        End If
      Next
      If iVal <> 100 Then
        Return False
      End If

      Return True

    Catch ex As Exception

    End Try

  End Function

  ''' <summary>
  ''' Overwrites KeyPath with the older program's key file as is. A True result means only that the
  ''' copy worked, not that the key is valid.
  ''' </summary>
  Private Function CopyEAM1Key() As Boolean

    Dim sPathEAM1 As String = "{CommonApplicationData}\Easy Audio mixer\reg.dat"
    sPathEAM1 = GlobalDefinitions.Util.GetAbsolutePath(sPathEAM1, False)
    If System.IO.File.Exists(sPathEAM1) Then
      Try
        Dim text As String = System.IO.File.ReadAllText(sPathEAM1)
        System.IO.File.WriteAllText(KeyPath, text)
      Catch ex As Exception
        Return False
      End Try
      'Copy key
      Return True
    Else
      Return False
    End If

  End Function


  Public Sub New()
    'make sure the key path is absolute
    KeyPath = GlobalDefinitions.Util.GetAbsolutePath(KeyPath, False)
  End Sub

End Class
