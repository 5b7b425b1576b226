' Rewrites house-property entries from the client file into a "_Dup" copy, moving some lines to
' new positions in the output. Each routine reads ClientPath one line at a time and copies nothing
' until a line contains StartStr. For each such entry it holds the first few lines, writes the
' address block, and then puts the held lines back after it. It drops "<PAN_CoOwner />" lines and
' copies the rent details as they are. The two routines differ only in the address tag they track:
' "<AddressDetail>" for the 2015 layout and "<AddressDetailWithZipCode>" for the 2017 layout.
Option Strict Off
Option Explicit On
Imports System.IO
Imports ADODB
Partial Public Class ZALVERIX5Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the 2015 layout, where each property's address sits in an &lt;AddressDetail&gt;
    ''' element. Only the lines of matched entries reach the output, along with an EndStr line that
    ''' directly follows an entry.
    ''' </summary>
    Private Sub edfunGeneral_H_2015(StartStr As String, EndStr As String)
        ' The form's _sourceStream field is pointed at the client file, which FileMode.Open
        ' requires to exist already.
        _sourceStream = New FileStream(ClientPath, FileMode.Open)

        ' Append mode makes the "_Dup" file grow across calls, so each call adds its entries after
        ' whatever earlier calls wrote.
        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sWriter As New StreamWriter((fs2))
        Dim sreader As New StreamReader((_sourceStream))

        Dim strTemp As String
        Dim varAa As Integer


        Dim TempAddressDetail1 As String = ""
        Dim TempAddressDetail2 As String = ""
        Dim TempAddressDetail3 As String = ""
        Dim TempIfLetOut As String = ""
        Dim TempTenant As String = ""
        Dim TempAddressDetail4 As String = ""

        Dim FlgBeforeVar100 As Boolean = False


        While sreader.Peek() > -1
            strTemp = sreader.ReadLine


            ' Both sides are trimmed, so "</ScheduleHP>" ends the scan at any indentation and
            ' anything after it is never read.
            If Trim(strTemp) = Trim("    </ScheduleHP>") Then
                Exit While
            End If

            ' InStr with CompareMethod.Text ignores case and returns the 1-based position, so any
            ' match counts as true under Option Strict Off.
            If InStr(strTemp, StartStr, CompareMethod.Text) Then

                ' Cleared for each entry, so held lines from the previous property cannot be
                ' written into this one.
                TempAddressDetail1 = ""
                TempAddressDetail2 = ""
                TempAddressDetail3 = ""
                TempIfLetOut = ""
                TempTenant = ""
                TempAddressDetail4 = ""
                sWriter.WriteLine(strTemp)

                ' The four lines after the start line are taken by position, not by tag. Changing
                ' the input order would move the wrong lines.
                strTemp = sreader.ReadLine
                TempAddressDetail1 = strTemp

                strTemp = sreader.ReadLine
                TempAddressDetail2 = strTemp

                strTemp = sreader.ReadLine
                TempAddressDetail3 = strTemp

                strTemp = sreader.ReadLine
                TempIfLetOut = strTemp

                strTemp = sreader.ReadLine
                FlgBeforeVar100 = False


                ' When the fifth line opens the address block, it is written by the loop below.
                ' Any other fifth line is held and written just before <Rentdetails>.
                If Trim(strTemp) = "<AddressDetail>" Then
                    FlgBeforeVar100 = True
                Else
                    TempAddressDetail4 = strTemp
                End If

                If Trim(TempAddressDetail1) <> "" Then
                    sWriter.WriteLine(TempAddressDetail1)
                End If

                ' Each line read here is written, so the closing address tag is copied as well.
                ' The loop relies on that closing tag being present.
                While InStr(strTemp, "</AddressDetail>", CompareMethod.Text) = 0
                    If Trim(strTemp) = "<AddressDetail>" And FlgBeforeVar100 = True Then
                        sWriter.WriteLine(strTemp)
                    End If
                    strTemp = sreader.ReadLine
                    sWriter.WriteLine(strTemp)
                End While

                ' The second and third held lines come out after the address block, not before it.
                If Trim(TempAddressDetail2) <> "" Then
                    sWriter.WriteLine(TempAddressDetail2)
                End If

                If Trim(TempAddressDetail3) <> "" Then
                    sWriter.WriteLine(TempAddressDetail3)
                End If


                strTemp = sreader.ReadLine


                ' Example: held lines A, B, C, then "<ifLetOut>Y</ifLetOut>", then
                ' "<AddressDetail>". The output is start, A, the address block, B, C, then the
                ' ifLetOut line just ahead of <TenantDetails>.
                If Trim(strTemp) = "<TenantDetails>" And Trim(TempIfLetOut) = "<ifLetOut>Y</ifLetOut>" Then
                    sWriter.WriteLine(TempIfLetOut)
                    TempIfLetOut = ""
                End If

                ' Copies lines up to, but not including, <Rentdetails>, and leaves out each
                ' "<PAN_CoOwner />" line. The ifLetOut line goes in ahead of the first
                ' <TenantDetails>, and only once, because it is cleared after use.
                While InStr(strTemp, "<Rentdetails>", CompareMethod.Text) = 0
                    If Trim(strTemp) <> "<PAN_CoOwner />" Then
                        sWriter.WriteLine(strTemp)
                    End If
                    strTemp = sreader.ReadLine
                    If Trim(strTemp) = "<TenantDetails>" And Trim(TempIfLetOut) = "<ifLetOut>Y</ifLetOut>" Then
                        sWriter.WriteLine(TempIfLetOut)
                        TempIfLetOut = ""
                    End If
                End While

                ' If no <TenantDetails> line came up, or the held line was not "Y", it is still
                ' written here, just before <Rentdetails>.
                If Trim(TempIfLetOut) <> "" Then
                    sWriter.WriteLine(TempIfLetOut)
                End If

                If Trim(TempTenant) <> "" Then
                    sWriter.WriteLine(TempTenant)
                End If

                If Trim(TempAddressDetail4) <> "" Then
                    sWriter.WriteLine(TempAddressDetail4)
                End If


                ' The rent details are copied unchanged up to </Rentdetails>, which the next
                ' statement writes.
                While InStr(strTemp, "</Rentdetails>", CompareMethod.Text) = 0
                    sWriter.WriteLine(strTemp)
                    strTemp = sreader.ReadLine
                End While

                sWriter.WriteLine(strTemp)

                strTemp = sreader.ReadLine
                ' The line after the entry is written only if it contains EndStr. Otherwise it is
                ' dropped, and the scan goes on from the line after it.
                If InStr(strTemp, EndStr, CompareMethod.Text) Then sWriter.WriteLine(strTemp)

                varAa = 1
            End If
        End While
        ' Closing the reader also closes _sourceStream, and closing the writer flushes the
        ' buffered output to "_Dup".
        sreader.Close()
        sWriter.Close()
    End Sub

    ''' <summary>
    ''' Matches the 2015 routine step for step, but tracks &lt;AddressDetailWithZipCode&gt; for the
    ''' 2017 layout.
    ''' </summary>
    Private Sub edfunGeneral_H_2017(StartStr As String, EndStr As String)
        _sourceStream = New FileStream(ClientPath, FileMode.Open)

        Dim fs2 As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sWriter As New StreamWriter((fs2))
        Dim sreader As New StreamReader((_sourceStream))

        Dim strTemp As String
        Dim varAa As Integer


        Dim TempAddressDetail1 As String = ""
        Dim TempAddressDetail2 As String = ""
        Dim TempAddressDetail3 As String = ""
        Dim TempIfLetOut As String = ""
        Dim TempTenant As String = ""
        Dim TempAddressDetail4 As String = ""
        Dim FlgBeforeVar100 As Boolean = False


        While sreader.Peek() > -1
            strTemp = sreader.ReadLine


            If Trim(strTemp) = Trim("    </ScheduleHP>") Then
                Exit While
            End If

            If InStr(strTemp, StartStr, CompareMethod.Text) Then

                TempAddressDetail1 = ""
                TempAddressDetail2 = ""
                TempAddressDetail3 = ""
                TempIfLetOut = ""
                TempTenant = ""
                TempAddressDetail4 = ""
                sWriter.WriteLine(strTemp)

                strTemp = sreader.ReadLine
                TempAddressDetail1 = strTemp

                strTemp = sreader.ReadLine
                TempAddressDetail2 = strTemp

                strTemp = sreader.ReadLine
                TempAddressDetail3 = strTemp

                strTemp = sreader.ReadLine
                TempIfLetOut = strTemp

                strTemp = sreader.ReadLine
                FlgBeforeVar100 = False

                ' As in the 2015 routine, a fifth line that opens the address element is written
                ' by the loop, and any other fifth line is held for later.
                If Trim(strTemp) = "<AddressDetailWithZipCode>" Then
                    FlgBeforeVar100 = True
                Else
                    TempAddressDetail4 = strTemp
                End If

                If Trim(TempAddressDetail1) <> "" Then
                    sWriter.WriteLine(TempAddressDetail1)
                End If

                ' Copies through the closing </AddressDetailWithZipCode>, which has to appear for
                ' this loop to end.
                While InStr(strTemp, "</AddressDetailWithZipCode>", CompareMethod.Text) = 0
                    If Trim(strTemp) = "<AddressDetailWithZipCode>" And FlgBeforeVar100 = True Then
                        sWriter.WriteLine(strTemp)
                    End If
                    strTemp = sreader.ReadLine
                    sWriter.WriteLine(strTemp)
                End While

                If Trim(TempAddressDetail2) <> "" Then
                    sWriter.WriteLine(TempAddressDetail2)
                End If

                If Trim(TempAddressDetail3) <> "" Then
                    sWriter.WriteLine(TempAddressDetail3)
                End If

                strTemp = sreader.ReadLine


                If Trim(strTemp) = "<TenantDetails>" And Trim(TempIfLetOut) = "<ifLetOut>Y</ifLetOut>" Then
                    sWriter.WriteLine(TempIfLetOut)
                    TempIfLetOut = ""
                End If

                While InStr(strTemp, "<Rentdetails>", CompareMethod.Text) = 0
                    If Trim(strTemp) <> "<PAN_CoOwner />" Then
                        sWriter.WriteLine(strTemp)
                    End If
                    strTemp = sreader.ReadLine
                    If Trim(strTemp) = "<TenantDetails>" And Trim(TempIfLetOut) = "<ifLetOut>Y</ifLetOut>" Then
                        sWriter.WriteLine(TempIfLetOut)
                        TempIfLetOut = ""
                    End If
                End While

                If Trim(TempIfLetOut) <> "" Then
                    sWriter.WriteLine(TempIfLetOut)
                End If

                If Trim(TempTenant) <> "" Then
                    sWriter.WriteLine(TempTenant)
                End If

                If Trim(TempAddressDetail4) <> "" Then
                    sWriter.WriteLine(TempAddressDetail4)
                End If


                While InStr(strTemp, "</Rentdetails>", CompareMethod.Text) = 0
                    sWriter.WriteLine(strTemp)
                    strTemp = sreader.ReadLine
                End While

                sWriter.WriteLine(strTemp)

                strTemp = sreader.ReadLine
                If InStr(strTemp, EndStr, CompareMethod.Text) Then sWriter.WriteLine(strTemp)

                varAa = 1
            End If
        End While
        sreader.Close()
        sWriter.Close()
    End Sub

End Class
