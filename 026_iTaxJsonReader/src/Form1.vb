' Reads a tax-return JSON file, lays its assessee details out as labelled rows in the DGV1 grid,
' and writes those rows to a pipe-delimited text file beside the executable. The input path and
' output name come from the command line or from TxtPath, and Form1_Load can run the whole
' read-and-write with no user input. ReadiTaxJsonAseDetail first deserializes the file into a
' typed model; when that model has no personalInfo, it hands the file to ReadJsonData, which walks
' a ZALVERIX-rooted JObject instead. Both readers append eight-value rows in a fixed label order,
' keep the next row index so they can bold the label cell, and finish by calling WriteFile.
' Fill_DGV1 must build the eight columns before either reader runs, and the program ends right
' after a read.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Imports System.Text
Imports System.IO

Public Class Form1
    ''' <summary>
    ''' Rebuilt on every call to ReadiTaxJsonAseDetail. NullValueHandling.Ignore makes Json.NET skip
    ''' JSON nulls, which leaves the matching model properties at their defaults. Formatting only
    ''' affects serialization, so it does nothing for this read.
    ''' </summary>
    Public JSONSs As JsonSerializerSettings
    ''' <summary>
    ''' Base name of the output text file, taken from the command line in Form1_Load. WriteFile adds
    ''' the startup folder and ".txt". With no arguments it stays Nothing, which concatenates as an
    ''' empty string, so the output is named just ".txt".
    ''' </summary>
    Dim TempFileNm As String

    Private Sub CmdBrowse_Click(sender As Object, e As EventArgs) Handles CmdBrowse.Click
        ' FileName is cleared first, so when ShowDialog leaves it empty the path already in
        ' TxtPath is kept rather than replaced by a stale name.
        CD.FileName = ""
        CD.ShowDialog()
        If CD.FileName <> "" Then
            TxtPath.Text = CD.FileName
        End If

    End Sub
    ''' <summary>
    ''' End stops the whole process at once, so nothing is read or written.
    ''' </summary>
    Private Sub CmdBack_Click(sender As Object, e As EventArgs) Handles CmdBack.Click

        End

    End Sub

    ''' <summary>
    ''' Turns a Base64 string into text: the string is decoded to raw bytes and those bytes are read
    ''' as UTF-8. Every 4 Base64 characters carry 3 bytes, so a 16-character value yields 12 bytes
    ''' before UTF-8 decoding. Input that is not valid Base64 makes Convert.FromBase64String throw a
    ''' FormatException, and nothing here catches it.
    ''' </summary>
    Public Shared Function Decode(ByVal text As String) As String
        Dim bytes As Byte() = System.Convert.FromBase64String(text)
        Dim plainText As String = System.Text.Encoding.UTF8.GetString(bytes)
        Return plainText
    End Function

    ''' <summary>
    ''' Typed reader. It deserializes the whole file into JsonItaxData, then adds rows section by
    ''' section in a fixed order, with blank spacer rows between sections, and calls WriteFile at
    ''' the end. The order is identity and address, Aadhar, bank accounts, directorships,
    ''' shareholdings, nature of business, two placeholder labels, then partnerships. A repeating
    ''' section adds one row per array entry, or a single label-only row when its data is absent or
    ''' empty, so every label appears at least once in the output.
    ''' </summary>
    Public Sub ReadiTaxJsonAseDetail(TempFileName As String)
        Dim JSONR As String

        JSONSs = New JsonSerializerSettings()
        JSONSs.Formatting = Formatting.Indented
        JSONSs.NullValueHandling = NullValueHandling.Ignore

        ' ReadAllText loads the whole file into memory; a missing file makes it throw before
        ' anything is added to the grid.
        JSONR = System.IO.File.ReadAllText(TempFileName)

        Dim json = JsonConvert.DeserializeObject(Of JsonItaxData)(JSONR, JSONSs)

        ' A file with no personalInfo at the top level is handed to ReadJsonData, which parses the
        ' "ZALVERIX" root layout instead. Exit Sub keeps this method from adding rows or calling
        ' WriteFile a second time, because ReadJsonData writes the output itself.
        If IsNothing(json.personalInfo) Then
            ReadJsonData(TempFileName)
            Exit Sub
        End If

        Dim row As Integer
        Dim row1() As String
        Dim aadhar As String
        ' Loop indexes for the repeating sections: bank accounts, directorships, shareholdings,
        ' nature-of-business entries and partnership firms, in that order.
        Dim tkbank As Integer
        Dim tk7104 As Integer
        Dim tk1B As Integer
        Dim tkNature As Integer
        Dim tkpartnership As Integer

        ' Starting at 0 assumes the grid holds no rows. After each Rows.Add the index is bumped,
        ' so DGV1.Rows(row) keeps pointing at the row just added. Fill_DGV1 clears the rows before
        ' a read, which keeps the indexes in step.
        row = 0
        ' Each row array has eight values, one per column Fill_DGV1 creates: column 0 is the label
        ' and columns 1 to 7 hold data. Here column 1 gets the verification name and columns 2 to
        ' 4 get the first name, middle name and surname or organisation name.
        row1 = {"Name of Assessee", json.personalInfo.assesseeVerName.ToString, json.personalInfo.assesseeName.firstName, json.personalInfo.assesseeName.middleName, json.personalInfo.assesseeName.surNameOrOrgName, "", "", ""}
        DGV1.Rows.Add(row1)
        ' Every label cell gets its own new Arial 12 bold font. Only column 0 is styled; data
        ' cells keep the grid's default style.
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        row1 = {"Status", json.personalInfo.status.ToString, "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        ' Residential Status carries no data in this reader. The label is still written so its
        ' line is present in the output.
        row1 = {"Residential Status", "", "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        row1 = {"PAN", json.personalInfo.pan, "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        row1 = {"Address Line1", json.personalInfo.address.residenceNo, "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        row1 = {"Address Line2", json.personalInfo.address.roadOrStreet, "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        row1 = {"Address Line3", json.personalInfo.address.localityOrArea, "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        row1 = {"Address Line4", "", "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        row1 = {"City", json.personalInfo.address.cityOrTownOrDistrict, "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        row1 = {"State", json.personalInfo.address.stateCode, "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        row1 = {"Country", "", "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        row1 = {"Pincode", json.personalInfo.address.pinCode, "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        row1 = {"Email ID", json.personalInfo.address.emailAddress, "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        row1 = {"Mobile No.", json.personalInfo.address.mobileNo, "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        ' IIf evaluates both arguments before choosing, so
        ' json.verification.declaration.fatherName is read even when personalInfo.fatherName is
        ' set, and verification with its declaration must be present. A fatherName of Nothing
        ' compares equal to "" in VB, so a missing value also falls back to the declaration's
        ' name.
        row1 = {"Father's Name", IIf(json.personalInfo.fatherName <> "", json.personalInfo.fatherName, json.verification.declaration.fatherName), "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        row1 = {"Date of Bith/Incorporation", json.personalInfo.dob, "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        ' The authorised-person rows come from verification: the name and PAN from its
        ' declaration, the capacity from verification itself.
        row1 = {"Authorised Person", json.verification.declaration.assesseeVerName, "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        row1 = {"Authorised Person Capacity", json.verification.capacity, "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        row1 = {"Authorised Person PAN", json.verification.declaration.assesseeVerPAN, "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1

        ' A missing aadhaarCardNo becomes an empty cell. Otherwise the stored value is treated as
        ' Base64 and passed through Decode before display, so a value that is not Base64 stops the
        ' read with an exception.
        aadhar = json.personalInfo.aadhaarCardNo
        If IsNothing(aadhar) Then
            aadhar = ""
            row1 = {"Aadhar", aadhar, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1
        Else
            aadhar = Decode(aadhar)
            row1 = {"Aadhar", aadhar, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1
        End If
        ' Blank spacer row. Its label cell is bolded like the others, though it holds no text.
        row1 = {"", "", "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        ' Only the first bankAccountDtls entry is read. Each of its addtnlBankDetails becomes one
        ' row, with account number, IFSC code, bank name and refund flag in columns 1 to 4, and a
        ' missing bankName becomes an empty cell. For example, two additional accounts give two
        ' rows, both labelled Bank Account Details.
        If Not IsNothing(json.bankAccountDtls) Then
            If json.bankAccountDtls(0).addtnlBankDetails.Length > 0 Then
                For tkbank = 0 To json.bankAccountDtls(0).addtnlBankDetails.Length - 1
                    row1 = {"Bank Account Details", json.bankAccountDtls(0).addtnlBankDetails(tkbank).bankAccountNo.ToString, json.bankAccountDtls(0).addtnlBankDetails(tkbank).ifsccode.ToString, IIf(IsNothing(json.bankAccountDtls(0).addtnlBankDetails(tkbank).bankName), "", json.bankAccountDtls(0).addtnlBankDetails(tkbank).bankName), json.bankAccountDtls(0).addtnlBankDetails(tkbank).useForRefund.ToString, "", "", ""}
                    DGV1.Rows.Add(row1)
                    DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                    row = row + 1
                Next
            Else
                row1 = {"Bank Account Details", "", "", "", "", "", "", ""}
                DGV1.Rows.Add(row1)
                DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                row = row + 1
            End If
        Else
            row1 = {"Bank Account Details", "", "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1
        End If
        row1 = {"", "", "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1
        ' The directorship, shareholding, nature-of-business and partnership sections all live
        ' under lastFiledZALVERIX. A null at any level and an empty array all fall through to the
        ' same label-only row, so the nested Ifs differ only in which level was missing.
        If Not IsNothing(json.lastFiledZALVERIX) Then
            If Not IsNothing(json.lastFiledZALVERIX.compDirectorPrvYr) Then
                If json.lastFiledZALVERIX.compDirectorPrvYr.compDirectorPrvYrDtls.Length > 0 Then
                    For tk7104 = 0 To json.lastFiledZALVERIX.compDirectorPrvYr.compDirectorPrvYrDtls.Length - 1
                        ' Directorship columns 1 to 5: shares type, company type, company name,
                        ' company PAN and DIN.
                        row1 = {"Company Directorship Details", json.lastFiledZALVERIX.compDirectorPrvYr.compDirectorPrvYrDtls(tk7104).sharesTypes, json.lastFiledZALVERIX.compDirectorPrvYr.compDirectorPrvYrDtls(tk7104).companyType, json.lastFiledZALVERIX.compDirectorPrvYr.compDirectorPrvYrDtls(tk7104).nameOfCompany, json.lastFiledZALVERIX.compDirectorPrvYr.compDirectorPrvYrDtls(tk7104).pan, json.lastFiledZALVERIX.compDirectorPrvYr.compDirectorPrvYrDtls(tk7104).din, "", ""}
                        DGV1.Rows.Add(row1)
                        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                        row = row + 1
                    Next
                Else
                    row1 = {"Company Directorship Details", "", "", "", "", "", "", ""}
                    DGV1.Rows.Add(row1)
                    DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                    row = row + 1
                End If
            Else
                row1 = {"Company Directorship Details", "", "", "", "", "", "", ""}
                DGV1.Rows.Add(row1)
                DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                row = row + 1
            End If
        Else
            row1 = {"Company Directorship Details", "", "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1
        End If

        row1 = {"", "", "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1

        If Not IsNothing(json.lastFiledZALVERIX) Then
            If Not IsNothing(json.lastFiledZALVERIX.heldUnlistedEqShrPrYr) Then
                If json.lastFiledZALVERIX.heldUnlistedEqShrPrYr.heldUnlistedEqShrPrYrDtls.Length > 0 Then
                    For tk1B = 0 To json.lastFiledZALVERIX.heldUnlistedEqShrPrYr.heldUnlistedEqShrPrYrDtls.Length - 1
                        ' Shareholding columns 1 to 5: company type, company name, company PAN,
                        ' opening number of shares and opening cost of acquisition.
                        row1 = {"Shareholding in Companies", json.lastFiledZALVERIX.heldUnlistedEqShrPrYr.heldUnlistedEqShrPrYrDtls(tk1B).companyType, json.lastFiledZALVERIX.heldUnlistedEqShrPrYr.heldUnlistedEqShrPrYrDtls(tk1B).nameOfCompany, json.lastFiledZALVERIX.heldUnlistedEqShrPrYr.heldUnlistedEqShrPrYrDtls(tk1B).pan, json.lastFiledZALVERIX.heldUnlistedEqShrPrYr.heldUnlistedEqShrPrYrDtls(tk1B).opngBalNumberOfShares, json.lastFiledZALVERIX.heldUnlistedEqShrPrYr.heldUnlistedEqShrPrYrDtls(tk1B).opngBalCostOfAcquisition, "", ""}
                        DGV1.Rows.Add(row1)
                        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                        row = row + 1
                    Next
                Else
                    row1 = {"Shareholding in Companies", "", "", "", "", "", "", ""}
                    DGV1.Rows.Add(row1)
                    DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                    row = row + 1
                End If
            Else
                row1 = {"Shareholding in Companies", "", "", "", "", "", "", ""}
                DGV1.Rows.Add(row1)
                DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                row = row + 1
            End If
        Else
            row1 = {"Shareholding in Companies", "", "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1
        End If

        row1 = {"", "", "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1

        If Not IsNothing(json.lastFiledZALVERIX) Then
            ' Nature of Business has one more null check than the other sections, because the
            ' NatureOfBusiness array sits one level below natOfBus. Each entry puts its trade name
            ' in column 1 and its code in column 2.
            If Not IsNothing(json.lastFiledZALVERIX.natOfBus) Then
                If Not IsNothing(json.lastFiledZALVERIX.natOfBus.NatureOfBusiness) Then
                    If json.lastFiledZALVERIX.natOfBus.NatureOfBusiness.Length > 0 Then
                        For tkNature = 0 To json.lastFiledZALVERIX.natOfBus.NatureOfBusiness.Length - 1
                            row1 = {"Nature of Business", json.lastFiledZALVERIX.natOfBus.NatureOfBusiness(tkNature).TradeName1, json.lastFiledZALVERIX.natOfBus.NatureOfBusiness(tkNature).Code, "", "", "", "", ""}
                            DGV1.Rows.Add(row1)
                            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                            row = row + 1
                        Next
                    Else
                        row1 = {"Nature of Business", "", "", "", "", "", "", ""}
                        DGV1.Rows.Add(row1)
                        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                        row = row + 1
                    End If
                Else
                    row1 = {"Nature of Business", "", "", "", "", "", "", ""}
                    DGV1.Rows.Add(row1)
                    DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                    row = row + 1
                End If
            Else
                row1 = {"Nature of Business", "", "", "", "", "", "", ""}
                DGV1.Rows.Add(row1)
                DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                row = row + 1
            End If
        Else
            row1 = {"Nature of Business", "", "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1
        End If

        row1 = {"", "", "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1

        ' The 44AD and 44AE labels are written with no data in every case, and each is followed by
        ' a spacer.
        row1 = {"Nature of Business 44AD", "", "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1

        row1 = {"", "", "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1

        row1 = {"Nature of Business 44AE", "", "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1

        row1 = {"", "", "", "", "", "", "", ""}
        DGV1.Rows.Add(row1)
        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
        row = row + 1

        If Not IsNothing(json.lastFiledZALVERIX) Then
            If Not IsNothing(json.lastFiledZALVERIX.scheduleIF) Then
                If json.lastFiledZALVERIX.scheduleIF.partnerFirmDetails.Length > 0 Then
                    For tkpartnership = 0 To json.lastFiledZALVERIX.scheduleIF.partnerFirmDetails.Length - 1
                        ' Partnership columns 1 to 4: firm name, firm PAN, profit share percent
                        ' and the audit-liability flag.
                        row1 = {"Partnership Details", json.lastFiledZALVERIX.scheduleIF.partnerFirmDetails(tkpartnership).firmName, json.lastFiledZALVERIX.scheduleIF.partnerFirmDetails(tkpartnership).firmPAN, json.lastFiledZALVERIX.scheduleIF.partnerFirmDetails(tkpartnership).profitSharePercent, json.lastFiledZALVERIX.scheduleIF.partnerFirmDetails(tkpartnership).isLiableToAudit, "", "", ""}
                        DGV1.Rows.Add(row1)
                        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                        row = row + 1
                    Next
                Else
                    row1 = {"Partnership Details", "", "", "", "", "", "", ""}
                    DGV1.Rows.Add(row1)
                    DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                    row = row + 1
                End If
            Else
                row1 = {"Partnership Details", "", "", "", "", "", "", ""}
                DGV1.Rows.Add(row1)
                DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                row = row + 1
            End If
        Else
            row1 = {"Partnership Details", "", "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1
        End If

        ' WriteFile dumps the whole grid, so the text file mirrors exactly the rows added above,
        ' spacers included.
        WriteFile()

    End Sub
    ''' <summary>
    ''' Reads returns stored under an "ZALVERIX" root with one ZALVERIX1 to ZALVERIX7 form object. It fills the
    ''' same labels as the typed reader, but only up to the bank section.
    ''' </summary>
    Public Sub ReadJsonData(TempFileName As String)
        ' JDR holds the raw text, KK the parsed root, ITRDR the ZALVERIX object, and the seven
        ' ZALVERIXnDR variables whichever form objects it contains. A form that is absent leaves
        ' its variable Nothing.
        Dim JDR As String
        Dim ITRDR As JObject
        Dim ZALVERIX7DR As JObject
        Dim ZALVERIX6DR As JObject
        Dim ZALVERIX5DR As JObject
        Dim ZALVERIX4DR As JObject
        Dim ZALVERIX3DR As JObject
        Dim ZALVERIX2DR As JObject
        Dim ZALVERIX1DR As JObject

        Dim KK As JObject
        JDR = System.IO.File.ReadAllText(TempFileName)

        ' JObject.Parse needs the file to hold a JSON object at its root; an array or malformed
        ' text makes it throw.
        KK = JObject.Parse(JDR)

        ' SelectToken returns Nothing when a name is absent, which is how the form checks below
        ' tell which of the seven forms the file holds.
        ITRDR = KK.SelectToken("ZALVERIX")
        ZALVERIX7DR = ITRDR.SelectToken("ZALVERIX7")
        ZALVERIX6DR = ITRDR.SelectToken("ZALVERIX6")
        ZALVERIX5DR = ITRDR.SelectToken("ZALVERIX5")
        ZALVERIX4DR = ITRDR.SelectToken("ZALVERIX4")
        ZALVERIX3DR = ITRDR.SelectToken("ZALVERIX3")
        ZALVERIX2DR = ITRDR.SelectToken("ZALVERIX2")
        ZALVERIX1DR = ITRDR.SelectToken("ZALVERIX1")

        If Not ITRDR Is Nothing Then
            Dim JsonOBJ As Object
            Dim PerAseData As JObject
            Dim AseData As JObject
            Dim AseName As JObject
            Dim Add As JObject
            Dim Decl As JObject

            ' These String locals receive JToken values through implicit conversion, and a missing
            ' token arrives as Nothing. VB's = treats Nothing as equal to "", so the = ""
            ' fallbacks below fire for both absent and empty fields.
            Dim ReNo As String
            Dim Fullname As String
            Dim Middlename As String
            Dim Common As String
            Dim LocalityOrarea As String
            Dim cityOrtownOrDistric As String
            Dim state As String
            Dim Country As String
            Dim Pincode As String
            Dim EmailId As String
            Dim MobileNo As String
            Dim FatherName As String
            Dim DOB As String
            Dim AseCapacity As String
            Dim AoName As String
            Dim PAN As String
            Dim AadharNo As String
            Dim AoCap As String
            Dim aoDeclaration As JObject
            Dim Status As String
            Dim AseZALVERIX As String

            Dim row As Integer
            Dim row1() As String

            Dim Refund As JObject
            Dim BankAcc As JObject
            Dim addtnlBankDetails As JArray
            Dim R As JToken
            Dim R1 As Integer
            Dim Ot As String
            Dim Ot1 As String
            Dim Ot2 As String
            Dim Ot3 As String
            Dim ACN As String

            ' The checks run from ZALVERIX7 down to ZALVERIX1 and each overwrites JsonOBJ, so when several
            ' forms are present the lowest-numbered one wins. This matches the ElseIf order at the
            ' AseZALVERIX block, so the form read and the form reported always agree.
            If Not ZALVERIX7DR Is Nothing Then
                JsonOBJ = ZALVERIX7DR
            End If

            If Not ZALVERIX6DR Is Nothing Then
                JsonOBJ = ZALVERIX6DR
            End If

            If Not ZALVERIX5DR Is Nothing Then
                JsonOBJ = ZALVERIX5DR
            End If

            If Not ZALVERIX4DR Is Nothing Then
                JsonOBJ = ZALVERIX4DR
            End If

            If Not ZALVERIX3DR Is Nothing Then
                JsonOBJ = ZALVERIX3DR
            End If

            If Not ZALVERIX2DR Is Nothing Then
                JsonOBJ = ZALVERIX2DR
            End If

            If Not ZALVERIX1DR Is Nothing Then
                JsonOBJ = ZALVERIX1DR
            End If

            ' row restarts at 0 for the same reason as in the typed reader: DGV1.Rows(row) must
            ' reach the row just added.
            row = 0

            ' Personal data is looked for in three places, and the first hit wins: PersonalInfo
            ' directly under the form, then PartA_GEN1.OrgFirmInfo, then PartA_GEN1.PersonalInfo.
            ' When PartA_GEN1 has both blocks, OrgFirmInfo is the one read.
            AseData = JsonOBJ.SelectToken("PersonalInfo")
            If IsNothing(AseData) Then
                PerAseData = JsonOBJ.SelectToken("PartA_GEN1")
                AseData = PerAseData.SelectToken("OrgFirmInfo")
                If IsNothing(AseData) Then
                    AseData = PerAseData.SelectToken("PersonalInfo")
                End If
            End If

            ' The name parts and Address both come from whichever block was chosen above, so the
            ' name and address rows describe the same party.
            AseName = AseData.SelectToken("AssesseeName")
            Add = AseData.SelectToken("Address")
            Fullname = AseName.SelectToken("FirstName")
            Middlename = AseName.SelectToken("MiddleName")
            Common = AseName.SelectToken("SurNameOrOrgName")
            PAN = AseData.SelectToken("PAN")

            ' Verification hangs off the form object itself, not off the personal block.
            aoDeclaration = JsonOBJ.SelectToken("Verification")

            Decl = aoDeclaration.SelectToken("Declaration")
            AoName = Decl.SelectToken("AssesseeVerName")
            ACN = Decl.SelectToken("AssesseeVerPAN")
            FatherName = Decl.SelectToken("FatherName")
            ' Capacity is taken from Verification first, and from its Declaration only when that
            ' value is absent or empty.
            AoCap = aoDeclaration.SelectToken("Capacity")

            If AoCap = "" Then
                AoCap = Decl.SelectToken("Capacity")
            End If

            ' Column 1 holds the declaration's verifier name, matching the typed reader, where
            ' column 1 holds assesseeVerName. Columns 2 to 4 hold the name parts.
            row1 = {"Name of Assessee", AoName, Fullname, Middlename, Common, "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1
            AseCapacity = ""
            Status = ""
            AseZALVERIX = ""
            AadharNo = AseData.SelectToken("AadhaarCardNo")
            ' An ZALVERIX1 return always gets capacity "I", and its Status tokens are not read.
            If Not IsNothing(ZALVERIX1DR) Then
                AseCapacity = "I"
            Else
                ' For the other forms, Status feeds column 1. When Status is missing,
                ' StatusOrCompanyType takes its place and SubStatus goes to column 2. If column 2
                ' is still empty, DomesticCompFlg is tried. For example, a form with Status
                ' present skips SubStatus entirely, so Status is still "" and DomesticCompFlg is
                ' read.
                AseCapacity = AseData.SelectToken("Status")
                If AseCapacity = "" Then
                    AseCapacity = AseData.SelectToken("StatusOrCompanyType")
                    Status = AseData.SelectToken("SubStatus")
                End If
                If Status = "" Then
                    Status = AseData.SelectToken("DomesticCompFlg")
                End If
            End If
            If Not IsNothing(ZALVERIX1DR) Then
                AseZALVERIX = "ZALVERIX1"
            ElseIf Not IsNothing(ZALVERIX2DR) Then
                AseZALVERIX = "ZALVERIX2"
            ElseIf Not IsNothing(ZALVERIX3DR) Then
                AseZALVERIX = "ZALVERIX3"
            ElseIf Not IsNothing(ZALVERIX4DR) Then
                AseZALVERIX = "ZALVERIX4"
            ElseIf Not IsNothing(ZALVERIX5DR) Then
                AseZALVERIX = "ZALVERIX5"
            ElseIf Not IsNothing(ZALVERIX6DR) Then
                AseZALVERIX = "ZALVERIX6"
            ElseIf Not IsNothing(ZALVERIX7DR) Then
                AseZALVERIX = "ZALVERIX7"
            End If
            ' Status row: column 1 is the capacity or status code, column 2 the sub-status or
            ' domestic flag, and column 3 the name of the form found.
            row1 = {"Status", AseCapacity, Status, AseZALVERIX, "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            row1 = {"Residential Status", "", "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            row1 = {"PAN", PAN, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            ReNo = Add.SelectToken("ResidenceNo")

            row1 = {"Address Line1", ReNo, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            LocalityOrarea = Add.SelectToken("LocalityOrArea")

            row1 = {"Address Line2", LocalityOrarea, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            cityOrtownOrDistric = Add.SelectToken("CityOrTownOrDistrict")
            row1 = {"Address Line3", cityOrtownOrDistric, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            row1 = {"Address Line4", "", "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            row1 = {"City", cityOrtownOrDistric, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            state = Add.SelectToken("StateCode")
            row1 = {"State", state, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            ' Unlike the typed reader, this reader fills Country, from CountryCode.
            Country = Add.SelectToken("CountryCode")
            row1 = {"Country", Country, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            Pincode = Add.SelectToken("PinCode")
            row1 = {"Pincode", Pincode, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            EmailId = Add.SelectToken("EmailAddress")
            row1 = {"Email ID", EmailId, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            MobileNo = Add.SelectToken("MobileNo")
            row1 = {"Mobile No.", MobileNo, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            ' IIf turns a missing FatherName into an empty string. Unlike the typed reader, there
            ' is no fallback to another field here.
            row1 = {"Father's Name", IIf(FatherName <> "", FatherName, ""), "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            ' DOB falls back to DateOFFormOrIncorp, so the same row carries either a birth date or
            ' a formation date.
            DOB = AseData.SelectToken("DOB")
            If DOB = "" Then
                DOB = AseData.SelectToken("DateOFFormOrIncorp")
            End If
            row1 = {"Date of Bith/Incorporation", DOB, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            row1 = {"Authorised Person", AoName, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            row1 = {"Authorised Person Capacity", AoCap, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            row1 = {"Authorised Person PAN", ACN, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            ' The Aadhaar value is written exactly as read; this reader does not pass it through
            ' Decode.
            row1 = {"Aadhar", AadharNo, "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            row1 = {"", "", "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1

            ' Refund is looked up directly under the form first, then under PartB_TTI.
            Refund = JsonOBJ.SelectToken("Refund")
            If IsNothing(Refund) Then
                Dim PB_TTI As JObject
                PB_TTI = JsonOBJ.SelectToken("PartB_TTI")
                Refund = PB_TTI.SelectToken("Refund")
            End If
            If Not Refund Is Nothing Then
                BankAcc = Refund.SelectToken("BankAccountDtls")
                If Not BankAcc Is Nothing Then
                    addtnlBankDetails = BankAcc.SelectToken("AddtnlBankDetails")
                    R1 = 0
                    If Not addtnlBankDetails Is Nothing Then
                        ' Each AddtnlBankDetails entry gives one row in the same column order as
                        ' the typed reader: account number, IFSC code, bank name (blank when
                        ' missing) and the refund flag.
                        For Each R In addtnlBankDetails
                            Ot = R.SelectToken("BankName")
                            Ot1 = R.SelectToken("IFSCCode")
                            Ot2 = R.SelectToken("BankAccountNo")
                            Ot3 = R.SelectToken("UseForRefund")

                            row1 = {"Bank Account Details", Ot2, Ot1, IIf(IsNothing(Ot), "", Ot), Ot3, "", "", ""}
                            DGV1.Rows.Add(row1)
                            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                            row = row + 1
                        Next
                    Else
                        row1 = {"Bank Account Details", "", "", "", "", "", "", ""}
                        DGV1.Rows.Add(row1)
                        DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                        row = row + 1
                    End If
                Else
                    row1 = {"Bank Account Details", "", "", "", "", "", "", ""}
                    DGV1.Rows.Add(row1)
                    DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                    row = row + 1
                End If
            Else
                row1 = {"Bank Account Details", "", "", "", "", "", "", ""}
                DGV1.Rows.Add(row1)
                DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
                row = row + 1
            End If

            row1 = {"", "", "", "", "", "", "", ""}
            DGV1.Rows.Add(row1)
            DGV1.Rows(row).Cells(0).Style.Font = New Font("Arial", 12, FontStyle.Bold)
            row = row + 1
        End If

        WriteFile()

    End Sub
    ''' <summary>
    ''' Writes every grid row as one line, joining its cells with "|". For example, the row
    ''' {"Status","I","","ZALVERIX1","","","",""} becomes "Status|I||ZALVERIX1||||", and a blank spacer row
    ''' becomes "|||||||". Cell values are written as they are, so a value holding a pipe or a line
    ''' break changes the field or line count.
    ''' </summary>
    Sub WriteFile()
        Dim objFSO
        Dim outFile As Object
        Dim file3 As String
        Dim file4 As String
        Dim pfr As Integer
        Dim pc As Integer
        ' The output path is the executable's folder, then TempFileNm, then ".txt". For example,
        ' TempFileNm "out" gives out.txt beside the executable.
        file3 = System.Windows.Forms.Application.StartupPath & "\" & TempFileNm & ".txt"
        ' Any earlier file of the same name is removed with Kill before a new one is created, so
        ' each run replaces the previous output rather than adding to it.
        If Me.ReportFileStatus(file3) = 1 Then
            Kill(Application.StartupPath & "\" & TempFileNm & ".txt")
        End If
        ' FileSystemObject is created by late binding through COM, so its members are resolved at
        ' run time and a misspelled member only fails when reached.
        objFSO = CreateObject("scripting.filesystemobject")
        outFile = objFSO.CreateTextFile(Application.StartupPath & "\" & TempFileNm & ".txt")
        ' Rows and columns are walked in grid order, so lines follow the order in which rows were
        ' added and fields run from column 0 to 7. AllowUserToAddRows is False, so there is no
        ' trailing new-row placeholder to write.
        For pfr = 0 To DGV1.Rows.Count - 1
            file4 = ""
            For pc = 0 To DGV1.Columns.Count - 1
                ' A cell whose Value is Nothing concatenates as an empty string, so unset cells
                ' become empty fields.
                file4 = file4 & DGV1.Rows(pfr).Cells(pc).Value & "|"
            Next

            ' The loop adds a pipe after every cell, so dropping the last character leaves seven
            ' separators for eight columns. With at least one column, file4 is never empty, so
            ' this trim happens on every row.
            If file4 <> "" Then
                file4 = Mid(file4, 1, Len(file4) - 1)
            End If
            outFile.WriteLine(file4)
        Next
        outFile.close()
    End Sub
    ''' <summary>
    ''' Returns 1 when the path exists as a file and 0 otherwise, using FileSystemObject.FileExists.
    ''' WriteFile compares the result with 1.
    ''' </summary>
    Function ReportFileStatus(ByVal filespec)
        Dim fso
        fso = CreateObject("Scripting.FileSystemObject")
        If (fso.FileExists(filespec)) Then
            ReportFileStatus = 1
        Else
            ReportFileStatus = 0
        End If
    End Function
    ''' <summary>
    ''' Resets the grid to eight empty text columns: the label column and Field1 to Field7. Every
    ''' reader row array holds eight values, so the readers depend on this column count.
    ''' AllowUserToAddRows = False keeps an extra blank row out of the grid, so WriteFile writes
    ''' only the rows the readers added.
    ''' </summary>
    Sub Fill_DGV1()

        DGV1.Rows.Clear()
        DGV1.Columns.Clear()
        DGV1.Columns.Add("Name", "Field0")
        DGV1.Columns.Add("Field1", "Field1")
        DGV1.Columns.Add("Field2", "Field2")
        DGV1.Columns.Add("Field3", "Field3")
        DGV1.Columns.Add("Field4", "Field4")
        DGV1.Columns.Add("Field5", "Field5")
        DGV1.Columns.Add("Field6", "Field6")
        DGV1.Columns.Add("Field7", "Field7")
        DGV1.ColumnHeadersDefaultCellStyle.BackColor = Color.LightSkyBlue
        DGV1.Columns(1).Width = 150
        DGV1.Columns(2).Width = 150
        DGV1.Columns(3).Width = 150
        DGV1.Columns(4).Width = 150
        DGV1.Columns(5).Width = 150
        DGV1.Columns(6).Width = 80
        DGV1.Columns(7).Width = 80
        ' Column 0 takes whatever width is left after the fixed columns (5 × 150 + 2 × 80 = 910)
        ' and a 5-pixel margin. A 1200-pixel-wide grid gives 1200 − 910 − 5 = 285.
        DGV1.Columns(0).Width = DGV1.Width - DGV1.Columns(1).Width - DGV1.Columns(2).Width - DGV1.Columns(3).Width - DGV1.Columns(4).Width - DGV1.Columns(5).Width - DGV1.Columns(6).Width - DGV1.Columns(7).Width - 5
        ' Rows grow to fit wrapped text, so long addresses show in full rather than being cut off.
        DGV1.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        DGV1.RowsDefaultCellStyle.WrapMode = DataGridViewTriState.True
        DGV1.AllowUserToAddRows = False
        ' Only the label column is read-only; data cells stay editable.
        DGV1.Columns(0).ReadOnly = True
    End Sub

    Sub FillData_DGV1()
    End Sub

    ''' <summary>
    ''' With two or more arguments, the first is the input path and the second the output base name,
    ''' and the read runs at once. Because CmdRead_Click ends the program, the later Fill_DGV1 call
    ''' is never reached in that case. With one argument only the output name is set, and the form
    ''' waits for the user.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If My.Application.CommandLineArgs.Count > 1 Then
            TxtPath.Text = My.Application.CommandLineArgs.Item(0)
            TempFileNm = My.Application.CommandLineArgs.Item(1)
            ' The columns must exist before the read, because every row adds eight values and
            ' would not fit an empty grid.
            Fill_DGV1()
            CmdRead_Click(Nothing, Nothing)
        Else
            If My.Application.CommandLineArgs.Count > 0 Then
                TempFileNm = My.Application.CommandLineArgs.Item(0)
            End If
        End If
        ' Builds the grid for interactive use. When the read ran above, End has already stopped
        ' the program before this line.
        Call Fill_DGV1()
    End Sub

    Private Sub CmdRead_Click(sender As Object, e As EventArgs) Handles CmdRead.Click
        ' Reads the path typed or browsed into TxtPath and writes the output, then End closes the
        ' program, so each run handles exactly one file.
        ReadiTaxJsonAseDetail(TxtPath.Text)
        End
    End Sub
End Class
