Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Math
Imports System.IO
Imports System.Xml

Partial Public Class frmZALVERIX7
  Inherits System.Windows.Forms.Form

  Private Sub RemoveRows_Xml()
    Dim fs As New System.IO.FileStream(ClientPath, IO.FileMode.Open)
    Dim filedel As New System.IO.FileInfo(ClientPath & "_Dup")
    If filedel.Exists Then
      filedel.Delete() ' Ensure that the target does not exist.
    End If
    Dim fc As FileStream
    fc = New FileStream(ClientPath & "_Dup", FileMode.CreateNew)
    Dim sw As New System.IO.StreamWriter(fc)
    Dim fp As New StreamReader(fs)
    Dim pos As Integer
    Dim pos2 As Integer
    Dim ZALVERIXStart As String
    Dim ZALVERIXEnd As String
    ZALVERIXStart = "xmlns=""http://incometaxindiaefiling.gov.in/ZALVERIX6"""
    ZALVERIXEnd = "xmlns=""http://incometaxindiaefiling.gov.in/Corpmaster"""

    Dim data As String
    While fp.Peek > -1
      data = fp.ReadLine
      If InStr(data, "NewDataSet", vbTextCompare) Then
        data = Replace(data, "NewDataSet", "ZALVERIX")
      End If
      If data <> "<NewDataSet>" And data <> "</NewDataSet>" Then
        If InStr(data, ZALVERIXStart, vbTextCompare) Then
          data = Replace(data, ZALVERIXStart, "")
        End If
        If InStr(data, ZALVERIXEnd, vbTextCompare) Then
          data = Replace(data, ZALVERIXEnd, "")
        End If
        If InStr(data, "NewDataSet", vbTextCompare) Then
          data = Replace(data, "NewDataSet ", "ITRETURN:ZALVERIX")
        End If
        If InStr(data, "T00:00:00", vbTextCompare) Then
          pos = InStr(data, "T00:", vbTextCompare)
          pos2 = InStr(pos, data, "<", vbTextCompare)
          ' Cuts from "T00:" up to the next "<", so "<Dt>2019-04-01T00:00:00</Dt>" becomes
          ' "<Dt>2019-04-01</Dt>"; a closing tag must follow on the same line.
          data = Mid(data, 1, pos - 1) & Mid(data, pos2)

          sw.WriteLine(data)
        Else
          sw.WriteLine(data)
        End If
      End If
    End While

    ' The original is still open through fp, so both streams are closed before the working file is
    ' copied over it.
    fp.Close()
    sw.Close()
    Dim newFile2 As FileInfo = filedel.CopyTo(ClientPath, True)
    filedel.Delete()

  End Sub

  Private Sub EditXmlFile()
    fs = New FileStream(ClientPath, FileMode.Open)

    Dim filedel As New System.IO.FileInfo(ClientPath & "_Dup")
    Dim fc As FileStream
    If filedel.Exists Then
      filedel.Delete() ' Ensure that the target does not exist.
    End If
    fc = New FileStream(ClientPath & "_Dup", FileMode.CreateNew)
    Dim sw As New System.IO.StreamWriter(fc)
    Dim fp As New StreamReader(fs)
    Dim data As String
    While fp.Peek > -1
      data = fp.ReadLine
      ' From 2019 on this tag's line is blanked, and the empty-line check below then drops it.
      If InStr(data, "<ProjectOrInstDtlsFlg>", vbTextCompare) And Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 Then
        data = ""
      End If

      ' Copying stops after the first OrgFirmInfo line; the rest of the working file is appended
      ' later by the block-copy routines.
      If InStr(data, "<OrgFirmInfo>", vbTextCompare) <> 0 Then
        sw.WriteLine(data)
        Exit While

      End If
      If data <> "" Then
        sw.WriteLine(data)

      End If

    End While


    fp.Close()
    sw.Close()
  End Sub

  '=========================
  'PURPOSE: This Function reads the xml (ZALVERIX-6) from backup file/client zalverix file
  '         and appends the block from Startstr to Endstr, together with the
  '         blocks that directly follow it, to another file.
  'parameters StartStr -- start string of xml which is commonly found to be fixed
  ':            EndStr = - later part of xml string always found to be constant

  'it mostly used in the case where there are multiple same tags required in xml as in schedule
  'sentence tags.
  Private Sub edfunGeneral_2_SI(ByVal StartStr As String, ByVal EndStr As String, Optional ByVal flg As Boolean = False)
    Dim data As String
    Dim rssumm As New ADODB.Recordset
    Dim Startchk As Integer

    fs = New FileStream(ClientPath, FileMode.Open)
    ' Append mode adds blocks after what earlier calls wrote into the working file.
    Dim fc1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)

    Dim sw As New System.IO.StreamWriter(fc1)
    Dim fp As New StreamReader(fs)


    While (fp.Peek > -1)
      data = fp.ReadLine
      ' Once the first StartStr line is found, every line is copied until a block end is not
      ' followed by another block.
      If Startchk = 1 Then GoTo Line3
      If InStr(data, StartStr, vbTextCompare) Then GoTo Line3
      GoTo Line2
Line3:
      sw.WriteLine(data)

      If InStr(data, EndStr, vbTextCompare) Then
        ' This consumes the line after EndStr; only a further StartStr line keeps copying going.
        data = fp.ReadLine
        If InStr(data, StartStr, vbTextCompare) Then
          sw.WriteLine(data)
        Else
          GoTo Line4
        End If
      End If
      Startchk = 1

Line2:


    End While
Line4:
    fp.Close()
    sw.Close()

    ' Only a call with flg True replaces the original with the working file.
    If flg = True Then
      Dim newFile As New System.IO.FileInfo(ClientPath & "_Dup")
      Dim newFile2 As System.IO.FileInfo
      newFile2 = newFile.CopyTo(ClientPath, True)

      newFile.Delete()

    End If

  End Sub

  '=========================
  'PURPOSE: This FUnction is for Other Income.
  'it mostly used in the case where there are multiple same tags required in xml as in schedule
  'sentence tags.
  Private Sub edfunGeneral_OTNew(ByVal StartStr As String, ByVal EndStr As String)
    Dim data As String

    fs = New FileStream(ClientPath, FileMode.Open)
    Dim fc1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)

    Dim sw As New System.IO.StreamWriter(fc1)
    Dim fp As New StreamReader(fs)
    Dim deduc As Boolean
    deduc = False

    While (fp.Peek > -1)
      data = fp.ReadLine
      If Trim(data) = "<Deductions>" Then
        GoTo Line4
      End If
      ' From 2014 on, copying also ends at this section.
      If Trim(data) = "<IncChargblSplRateOS>" And Val(Mid(mdMain.GlYear, 1, 4)) >= 2014 Then
        GoTo Line4
      End If
      If deduc = True Then GoTo Line3
      If InStr(data, StartStr, vbTextCompare) Then GoTo Line3
      GoTo Line2
Line3:
      sw.WriteLine(data)
      deduc = True
Line2:
    End While
Line4:
    fp.Close()
    sw.Close()

  End Sub

End Class
