' Shortens address strings by removing configured domain suffixes, and keeps a most-recently-used
' folder list that is stored as one pipe-separated user setting. It also holds small late-bound
' helpers for comparing, clearing and converting values. VersimpelEmailAdressen and UpdateMRU log
' their errors instead of throwing. On failure VersimpelEmailAdressen returns its input unchanged.
Imports M2FRoutines
Imports MSOutlook = Microsoft.Office.Interop.Outlook
Imports MSOffice = Microsoft.Office.Core


Module AuxiliaryFunctions
  ''' <summary>
  ''' Shortening happens only when LanReg.REG.Inkorten is set. An empty domain argument is replaced
  ''' by GetBedrijfsExtensie(), and because the parameter is ByRef, that value is also written back
  ''' into the caller's variable.
  ''' </summary>
  Public Function VersimpelEmailAdressen(ByRef Adressen As String, Optional ByRef TeVerwijderenAdresDomeinen As String = "") As String
    Try

      If TeVerwijderenAdresDomeinen = "" Then
        TeVerwijderenAdresDomeinen = GetBedrijfsExtensie()
      End If
      If LanReg.REG.Inkorten And CBool(TeVerwijderenAdresDomeinen <> "") Then
        Dim Domeinen() As String = TeVerwijderenAdresDomeinen.Split(CChar(";"))
        Dim lIndex As Integer = 0
        For i As Integer = 0 To UBound(Domeinen)
          If Domeinen(i).Trim <> "" Then
            lIndex += 1
          End If
        Next
        ' Blank entries are dropped in two passes, one to count and one to copy, so Domeinen1 is
        ' sized exactly. For example, "a.nl; ;b.com" splits into three items but yields a
        ' two-element array. Kept entries are stored untrimmed, so " b.com" would keep its leading
        ' space.
        If lIndex = 0 Then : Return Adressen : End If
        Dim Domeinen1(lIndex - 1) As String
        lIndex = 0
        For i As Integer = 0 To UBound(Domeinen)
          If Domeinen(i).Trim <> "" Then
            Domeinen1(lIndex) = Domeinen(i)
            lIndex += 1
          End If
        Next
        ' CompareMethod.Text makes domain matching case-insensitive.
        Return StringManipulations.RemoveMultiple(Adressen, Domeinen1, CompareMethod.Text)
      Else
        Return Adressen
      End If
    Catch ex As Exception
      LogError(ex, "VersimpelEmailAdressen")
      Return Adressen
    End Try
  End Function
  Public Sub UpdateMRU(ByVal FullPath As String)
    Try
      LogMethodTrace("UpdateMRU", True)

      Dim Path As String : Path = GetDir(FullPath, True)
      LogValue("Path", Path)

      Dim MRUList As List(Of String) = RegToList(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "MRUFolderList", "|", "")
      If Not IO.Directory.Exists(Path) Then
        LogError("Saving non-directory to MRU Folders!", -312121)
      End If
      ' The match is case-insensitive, so "C:\Docs" and "c:\docs" count as one entry. An existing
      ' entry is moved to the front rather than duplicated.
      Dim lIndex As Integer = MRUList.FindIndex(Function(element As String) element.ToLower = Path.ToLower)
      If lIndex < 0 Then
        MRUList.Insert(0, Path)
      Else
        MRUList.RemoveAt(lIndex)
        MRUList.Insert(0, Path)
      End If

      ' A stored MRUMax of 0 is treated as the default of 30.
      MRUListMaxItems = CInt(INIRegistryLib.GetM2FRegINIValue(INIRegistryLib.M2FRegType.MailToFile_SETTINGS, "MRUMax", "30"))
      If MRUListMaxItems = 0 Then : MRUListMaxItems = 30 : End If
      ' Entries are removed from the end backwards so indices stay valid. With 32 entries and a
      ' maximum of 30, i runs from 31 down to 30, dropping the two oldest.
      For i As Integer = MRUList.Count - 1 To MRUListMaxItems Step -1
        MRUList.RemoveAt(i)
      Next

      ListToReg(INIRegistryLib.M2FRegType.MailToFile_USER_SETTINGS, "MRUFolderList", "|", MRUList)
    Catch ex As Exception
      LogError(ex, "")
    Finally
      LogMethodTrace("UpdateMRU", False)
    End Try
  End Sub

End Module

Module BasicFunctions
  ''' <summary>
  ''' The comparison is late-bound on Object. On a tie, min returns Y and max returns X.
  ''' </summary>
  Public Function min(ByVal X As Object, ByVal Y As Object) As Object
    If X < Y Then
      min = X
    Else
      min = Y
    End If
  End Function
  Public Function max(ByVal X As Object, ByVal Y As Object) As Object
    If X < Y Then
      max = Y
    Else
      max = X
    End If
  End Function
  ''' <summary>
  ''' Clears the caller's own reference, because the parameter is ByRef.
  ''' </summary>
  Public Sub Unregister_Object(ByRef Obj As Object)

    If Not Obj Is Nothing Then
      Obj = Nothing
    End If

  End Sub
  Public Function TypeComp(ByRef a As Object, ByRef b As Object) As Boolean

    TypeComp = StrComp(TypeName(a), TypeName(b)) = 0

  End Function
  Public Function Bool2String(ByRef BoolValue As Boolean) As String
    On Error GoTo L0
    If BoolValue Then Return "True" Else Return "False"
L0:
    Return ""
  End Function
  ''' <summary>
  ''' Any value CBool cannot convert, such as "abc", yields False instead of an error.
  ''' </summary>
  Public Function String2Bool(ByRef StringValue As String) As Boolean
    On Error GoTo L0
    Return CBool(StringValue)
L0:
    Return False
  End Function

End Module
