' Converts shell-style display paths to drive paths and cuts paths apart with InStr, InStrRev and
' Mid. The functions are independent and keep no state.
Option Strict Off
Option Explicit On 
Module mStrings

Function GetUNCExplorerPath(ByVal stPath As String) As String
  Dim inPosArr(3) As Short
  inPosArr(0) = InStr(stPath, "(", CompareMethod.Text)
  ' Takes the two characters after the first "(", such as the "C:" in "Local Disk (C:)".
  Dim stComputer As String = Mid(stPath, inPosArr(0) + 1, 2)
  inPosArr(1) = InStr(stPath, ")", CompareMethod.Text)
  inPosArr(2) = InStr(stPath, "My Computer", CompareMethod.Text)
  inPosArr(3) = InStr(stPath, "My Network Drives", CompareMethod.Text)
  If inPosArr(2) > 0 And inPosArr(0) > 0 Then
    If Right(stPath, 1) <> "\" Then
       ' "My Computer\Local Disk (C:)\Temp" gives "C:" plus "\Temp" plus "\", which is "C:\Temp\".
       GetUNCExplorerPath = stComputer & Mid(stPath, inPosArr(1) + 1, Len(stPath)) & "\"
    Else
       GetUNCExplorerPath = stComputer & Mid(stPath, inPosArr(1) + 1, Len(stPath))
    End If
  Else
    If inPosArr(3) > 0 Then
     If inPosArr(1) > 0 Then
       If Right(stPath, 1) <> ")" Then
        ' Keeps the text inside the brackets, then skips ")" and the character after it. "My
        ' Network Drives\share (Z:)\docs" gives "Z:\docs\", and a path ending in ")" gives "Z:\".
        GetUNCExplorerPath = Mid(stPath, inPosArr(0) + 1, inPosArr(1) - inPosArr(0) - 1) & "\" & Mid(stPath, inPosArr(1) + 2, Len(stPath) - inPosArr(1)) & "\"
       Else
        GetUNCExplorerPath = Mid(stPath, inPosArr(0) + 1, inPosArr(1) - inPosArr(0) - 1) & "\" & Mid(stPath, inPosArr(1) + 2, Len(stPath) - inPosArr(1))
       End If
     Else
       If Right(stPath, 1) <> "\" Then
        GetUNCExplorerPath = stPath & "\"
       Else
        GetUNCExplorerPath = stPath
       End If
     End If
    Else
       GetUNCExplorerPath = ""
    End If
  End If
End Function

Function StripUNCExtension(ByVal stPath As String) As String
 Dim inPosArr(1) As String
 If Right(stPath, 1) <> "\" Then stPath = stPath & "\"
 ' A three-character path such as "C:\" is a drive root and has no parent to strip.
 If Trim(Len(stPath)) = 3 Then StripUNCExtension = stPath : Exit Function
 inPosArr(0) = InStrRev(stPath, "\", Len(stPath) - 1, CompareMethod.Text)
 ' "C:\Temp\Sub" becomes "C:\Temp\Sub\". The search starts at the next-to-last character, finds
 ' the backslash at 8 and returns "C:\Temp\".
 If inPosArr(0) > 1 Then StripUNCExtension = Mid(stPath, 1, inPosArr(0)) : Exit Function
 StripUNCExtension = ""
End Function
 
Function ftnGetUNCExtension(ByVal stPath As String) As String
 Dim inPosArr(1) As String
 If Right(stPath, 1) = "\" Then stPath = Left(stPath, Len(stPath) - 1)
 inPosArr(0) = InStrRev(stPath, "\", , CompareMethod.Text)
 ' Gives "Sub" for "C:\Temp\Sub\". With no backslash, InStrRev gives 0 and the whole string comes
 ' back.
 ftnGetUNCExtension = Mid(stPath, CDbl(inPosArr(0) + 1), Len(stPath))
End Function

Function CDInserted(ByVal stPath As String) As String
 Dim inPos As Short = InStr(stPath, "\", CompareMethod.Text)
 If inPos > 0 Then CDInserted = Mid(stPath, inPos + 1, Len(stPath)) : Exit Function
 CDInserted = ""
End Function

Function GetUNCRenameBefAftPaths(ByVal stPath As String, ByVal stPart As String) As String
 ' "old¬new" gives "old" for FIRST_PART and "new" for SECOND_PART. FIRST_PART needs the separator
 ' to be present.
 Dim inPos As Short = InStr(stPath, "¬", CompareMethod.Text)
 Select Case stPart
  Case "FIRST_PART"
   GetUNCRenameBefAftPaths = Mid(stPath, 1, inPos - 1)
  Case "SECOND_PART"
   GetUNCRenameBefAftPaths = Mid(stPath, inPos + 1, Len(stPath))
  Case Else
   GetUNCRenameBefAftPaths = ""
 End Select
End Function

End Module
