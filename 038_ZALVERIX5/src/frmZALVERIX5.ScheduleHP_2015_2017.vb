' Rewrites the Schedule HP entries of the file at ClientPath into a sibling file named with "_Dup"
' appended, reordering lines inside each entry. Two routines do the same work and differ only in
' the address element they look for, one plain and one with a zip code. Each reads line by line
' through the shared fs field, copies only entries that open with a line containing StartStr, and
' stops at the closing ScheduleHP tag. The output is opened in append mode, so repeated calls add
' to the same file rather than replacing it.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO
Partial Public Class frmZALVERIX5
	Inherits System.Windows.Forms.Form
	
#Region "Schedule HP"


    ''' <summary>
    ''' Processes entries that use the plain AddressDetail element. Lines outside an entry are read
    ''' but never written, so the output holds only the reordered entries. Opening ClientPath with
    ''' FileMode.Open throws if the file is absent.
    ''' </summary>
    Private Sub edfunGeneral_H_2015(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim intcnt As Integer
        Dim ISLetout As Boolean
        Dim fsCreate As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim PropertyStr As String
        Dim PublicPoorStr As String
        Dim PAN_CoOwner As String
        Dim TenantStr As String
        Dim RentStr As String
        Dim AddressStr As String
        Dim objReader As StreamReader
        Dim LineStr As String
        Dim swApp As New StreamWriter(fsCreate)
        objReader = New StreamReader(fs)
        PropertyStr = ""
        PublicPoorStr = ""
        PAN_CoOwner = ""
        TenantStr = ""
        RentStr = ""
        AddressStr = ""
        ISLetout = False

        While objReader.Peek > -1
            LineStr = objReader.ReadLine

            ' Both sides are trimmed, so the end tag matches at any indentation, and the literal's
            ' leading spaces drop out.
            If Trim(LineStr) = Trim("    </ScheduleHP>") Then Exit While

            ' InStr returns the 1-based match position or 0, and Option Strict Off lets a nonzero
            ' position count as True. Text comparison makes the match case-insensitive.
            If InStr(LineStr, StartStr, CompareMethod.Text) Then
                PropertyStr = ""
                PublicPoorStr = ""
                PAN_CoOwner = ""
                TenantStr = ""
                RentStr = ""
                AddressStr = ""
                swApp.WriteLine(LineStr)
                ' The four lines after the opening line are held back in order as the property,
                ' public/poor, co-owner and tenant lines. Each fixed position in the input
                ' therefore decides which buffer a line lands in.
                LineStr = objReader.ReadLine
                PropertyStr = LineStr
                LineStr = objReader.ReadLine
                PublicPoorStr = LineStr
                LineStr = objReader.ReadLine
                PAN_CoOwner = LineStr
                LineStr = objReader.ReadLine
                TenantStr = LineStr
                LineStr = objReader.ReadLine
                ISLetout = False

                ' A fifth line that opens the address block stays in place. Anything else is held
                ' in AddressStr and written later, just before the rent block.
                If Trim(LineStr) = "<AddressDetail>" Then
                    ISLetout = True
                Else
                    AddressStr = LineStr
                End If
                If Not Trim(PropertyStr) = "" Then swApp.WriteLine(PropertyStr)

                ' Every entry must contain </AddressDetail>, <Rentdetails> and </Rentdetails>,
                ' because the copy loops end only on those tags or at the end of the file.
                While LineStr IsNot Nothing AndAlso InStr(LineStr, "</AddressDetail>", CompareMethod.Text) = 0
                    ' The opening tag was already read before the loop, so it has to be written
                    ' here. Every later line is written right after it is read, including the
                    ' closing address tag that ends the loop.
                    If Trim(LineStr) = "<AddressDetail>" And ISLetout = True Then
                        swApp.WriteLine(LineStr)
                    End If
                    LineStr = objReader.ReadLine
                    swApp.WriteLine(LineStr)
                End While

                ' These two held lines move to after the address block. A co-owner line is written
                ' even when it is the empty element, since only blank strings are skipped.
                If Not Trim(PublicPoorStr) = "" Then swApp.WriteLine(PublicPoorStr)
                If Not Trim(PAN_CoOwner) = "" Then swApp.WriteLine(PAN_CoOwner)
                LineStr = objReader.ReadLine
                ' When the tenant line is the let-out "Y" flag, it is written right before the
                ' TenantDetails opener. Clearing TenantStr stops it from being written again
                ' further down.
                If Trim(LineStr) = "<TenantDetails>" And Trim(TenantStr) = "<ifLetOut>Y</ifLetOut>" Then
                    swApp.WriteLine(TenantStr)
                    TenantStr = ""
                End If
                While LineStr IsNot Nothing AndAlso InStr(LineStr, "<Rentdetails>", CompareMethod.Text) = 0
                    ' Empty co-owner elements met in this stretch are dropped. The Rentdetails
                    ' opener ends the loop without being written here.
                    If Not Trim(LineStr) = "<PAN_CoOwner />" Then swApp.WriteLine(LineStr)
                    LineStr = objReader.ReadLine
                    If Trim(LineStr) = "<TenantDetails>" And Trim(TenantStr) = "<ifLetOut>Y</ifLetOut>" Then
                        swApp.WriteLine(TenantStr)
                        TenantStr = ""
                    End If
                End While

                ' A tenant flag that was not placed before TenantDetails, for example an "N" flag,
                ' lands here. The held fifth line follows it, all ahead of the Rentdetails opener.
                If Not Trim(TenantStr) = "" Then swApp.WriteLine(TenantStr)
                If Not Trim(RentStr) = "" Then swApp.WriteLine(RentStr)
                If Not Trim(AddressStr) = "" Then swApp.WriteLine(AddressStr)
                While LineStr IsNot Nothing AndAlso InStr(LineStr, "</Rentdetails>", CompareMethod.Text) = 0
                    swApp.WriteLine(LineStr)
                    LineStr = objReader.ReadLine
                End While
                ' Writes the closing Rentdetails line. The line after it is consumed either way
                ' and written only when it contains EndStr, so any other line there is lost before
                ' the outer loop resumes looking for StartStr.
                swApp.WriteLine(LineStr)
                LineStr = objReader.ReadLine
                If Not InStr(LineStr, EndStr, CompareMethod.Text) = 0 Then swApp.WriteLine(LineStr)
                intcnt = 1
            End If
        End While
        objReader.Close()
        swApp.Close()
    End Sub

    ''' <summary>
    ''' Follows the same flow as edfunGeneral_H_2015, except that the address block is recognised by
    ''' AddressDetailWithZipCode tags.
    ''' </summary>
    Private Sub edfunGeneral_H_2017(ByVal StartStr As String, ByVal EndStr As String)
        fs = New FileStream(ClientPath, FileMode.Open)
        Dim intcnt As Integer
        Dim ISLetout As Boolean
        Dim fsCreate As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim PropertyStr As String
        Dim PublicPoorStr As String
        Dim PAN_CoOwner As String
        Dim TenantStr As String
        Dim RentStr As String
        Dim AddressStr As String
        Dim objReader As StreamReader
        Dim LineStr As String
        Dim swApp As New StreamWriter(fsCreate)
        objReader = New StreamReader(fs)
        PropertyStr = ""
        PublicPoorStr = ""
        PAN_CoOwner = ""
        TenantStr = ""
        RentStr = ""
        AddressStr = ""
        ISLetout = False

        While objReader.Peek > -1
            LineStr = objReader.ReadLine

            If Trim(LineStr) = Trim("    </ScheduleHP>") Then Exit While

            If InStr(LineStr, StartStr, CompareMethod.Text) Then
                PropertyStr = ""
                PublicPoorStr = ""
                PAN_CoOwner = ""
                TenantStr = ""
                RentStr = ""
                AddressStr = ""
                swApp.WriteLine(LineStr)
                LineStr = objReader.ReadLine
                PropertyStr = LineStr
                LineStr = objReader.ReadLine
                PublicPoorStr = LineStr
                LineStr = objReader.ReadLine
                PAN_CoOwner = LineStr
                LineStr = objReader.ReadLine
                TenantStr = LineStr
                LineStr = objReader.ReadLine
                ISLetout = False

                ' Matching uses the zip code tag here and in the copy loop below. A file that uses
                ' the plain tag would make that loop run to the end of the file.
                If Trim(LineStr) = "<AddressDetailWithZipCode>" Then
                    ISLetout = True
                Else
                    AddressStr = LineStr
                End If
                If Not Trim(PropertyStr) = "" Then swApp.WriteLine(PropertyStr)

                While LineStr IsNot Nothing AndAlso InStr(LineStr, "</AddressDetailWithZipCode>", CompareMethod.Text) = 0
                    If Trim(LineStr) = "<AddressDetailWithZipCode>" And ISLetout = True Then
                        swApp.WriteLine(LineStr)
                    End If
                    LineStr = objReader.ReadLine
                    swApp.WriteLine(LineStr)
                End While

                If Not Trim(PublicPoorStr) = "" Then swApp.WriteLine(PublicPoorStr)
                If Not Trim(PAN_CoOwner) = "" Then swApp.WriteLine(PAN_CoOwner)
                LineStr = objReader.ReadLine
                If Trim(LineStr) = "<TenantDetails>" And Trim(TenantStr) = "<ifLetOut>Y</ifLetOut>" Then
                    swApp.WriteLine(TenantStr)
                    TenantStr = ""
                End If
                While LineStr IsNot Nothing AndAlso InStr(LineStr, "<Rentdetails>", CompareMethod.Text) = 0
                    If Not Trim(LineStr) = "<PAN_CoOwner />" Then swApp.WriteLine(LineStr)
                    LineStr = objReader.ReadLine
                    If Trim(LineStr) = "<TenantDetails>" And Trim(TenantStr) = "<ifLetOut>Y</ifLetOut>" Then
                        swApp.WriteLine(TenantStr)
                        TenantStr = ""
                    End If
                End While

                If Not Trim(TenantStr) = "" Then swApp.WriteLine(TenantStr)
                If Not Trim(RentStr) = "" Then swApp.WriteLine(RentStr)
                If Not Trim(AddressStr) = "" Then swApp.WriteLine(AddressStr)
                While LineStr IsNot Nothing AndAlso InStr(LineStr, "</Rentdetails>", CompareMethod.Text) = 0
                    swApp.WriteLine(LineStr)
                    LineStr = objReader.ReadLine
                End While
                swApp.WriteLine(LineStr)
                LineStr = objReader.ReadLine
                If Not InStr(LineStr, EndStr, CompareMethod.Text) = 0 Then swApp.WriteLine(LineStr)
                intcnt = 1
            End If
        End While
        objReader.Close()
        swApp.Close()
    End Sub


#End Region
End Class
