' Holds two membership checks that each decide whether a firm name belongs to a fixed, hard-coded
' set of names, one set per check. Each function builds its own ArrayList of names on every call,
' looks up the given name with IndexOf and reports True when it is found. The two sets are
' separate and partly overlap, so one name can pass both checks, one of them or neither. The
' functions share no state, and they can be called in any order.
Imports System.Data.OleDb
Imports PmsPatch.clsConvert
Imports Microsoft.VisualBasic.Compatibility
Imports PmsEssReportNet4v2.clsCreateReport
Imports ImportExportPMS

Partial Module clsConvert


    ''' <summary>
    ''' The body is empty, so calling this routine has no effect.
    ''' </summary>
    Sub BBBBBBB()

    End Sub


    ' check firm  
    Function asCheckFirmForIMS(ByVal FirmName As String) As Boolean
        ' A new list is filled on every call and discarded afterwards, so each check costs about a
        ' hundred Add calls; changing the set means editing these lines.
        Dim arrList As New ArrayList
        ' The entries run in unbroken order from "FIRM 001" to "FIRM 112". Each name is an
        ' upper-case word, one space and a three-digit number padded with zeros, and a caller must
        ' pass exactly that form.
        arrList.Add("FIRM 001")
        arrList.Add("FIRM 002")
        arrList.Add("FIRM 003")
        arrList.Add("FIRM 004")
        arrList.Add("FIRM 005")
        arrList.Add("FIRM 006")
        arrList.Add("FIRM 007")
        arrList.Add("FIRM 008")
        arrList.Add("FIRM 009")
        arrList.Add("FIRM 010")
        arrList.Add("FIRM 011")
        arrList.Add("FIRM 012")
        arrList.Add("FIRM 013")
        arrList.Add("FIRM 014")
        arrList.Add("FIRM 015")
        arrList.Add("FIRM 016")
        arrList.Add("FIRM 017")
        arrList.Add("FIRM 018")
        arrList.Add("FIRM 019")
        arrList.Add("FIRM 020")
        arrList.Add("FIRM 021")
        arrList.Add("FIRM 022")
        arrList.Add("FIRM 023")
        arrList.Add("FIRM 024")
        arrList.Add("FIRM 025")
        arrList.Add("FIRM 026")
        arrList.Add("FIRM 027")
        arrList.Add("FIRM 028")
        arrList.Add("FIRM 029")
        arrList.Add("FIRM 030")
        arrList.Add("FIRM 031")
        arrList.Add("FIRM 032")
        arrList.Add("FIRM 033")
        arrList.Add("FIRM 034")
        arrList.Add("FIRM 035")
        arrList.Add("FIRM 036")
        arrList.Add("FIRM 037")
        arrList.Add("FIRM 038")
        arrList.Add("FIRM 039")
        arrList.Add("FIRM 040")
        arrList.Add("FIRM 041")
        arrList.Add("FIRM 042")
        arrList.Add("FIRM 043")
        arrList.Add("FIRM 044")
        arrList.Add("FIRM 045")
        arrList.Add("FIRM 046")
        arrList.Add("FIRM 047")
        arrList.Add("FIRM 048")
        arrList.Add("FIRM 049")
        arrList.Add("FIRM 050")
        arrList.Add("FIRM 051")
        arrList.Add("FIRM 052")
        arrList.Add("FIRM 053")
        arrList.Add("FIRM 054")
        arrList.Add("FIRM 055")
        arrList.Add("FIRM 056")
        arrList.Add("FIRM 057")
        arrList.Add("FIRM 058")
        arrList.Add("FIRM 059")
        arrList.Add("FIRM 060")
        arrList.Add("FIRM 061")
        arrList.Add("FIRM 062")
        arrList.Add("FIRM 063")
        arrList.Add("FIRM 064")
        arrList.Add("FIRM 065")
        arrList.Add("FIRM 066")
        arrList.Add("FIRM 067")
        arrList.Add("FIRM 068")
        arrList.Add("FIRM 069")
        arrList.Add("FIRM 070")
        arrList.Add("FIRM 071")
        arrList.Add("FIRM 072")
        arrList.Add("FIRM 073")
        arrList.Add("FIRM 074")
        arrList.Add("FIRM 075")
        arrList.Add("FIRM 076")
        arrList.Add("FIRM 077")
        arrList.Add("FIRM 078")
        arrList.Add("FIRM 079")
        arrList.Add("FIRM 080")
        arrList.Add("FIRM 081")
        arrList.Add("FIRM 082")
        arrList.Add("FIRM 083")
        arrList.Add("FIRM 084")
        arrList.Add("FIRM 085")
        arrList.Add("FIRM 086")
        arrList.Add("FIRM 087")
        arrList.Add("FIRM 088")
        arrList.Add("FIRM 089")
        arrList.Add("FIRM 090")
        arrList.Add("FIRM 091")
        arrList.Add("FIRM 092")
        arrList.Add("FIRM 093")
        arrList.Add("FIRM 094")
        arrList.Add("FIRM 095")
        arrList.Add("FIRM 096")
        arrList.Add("FIRM 097")
        arrList.Add("FIRM 098")
        arrList.Add("FIRM 099")
        arrList.Add("FIRM 100")
        arrList.Add("FIRM 101")
        arrList.Add("FIRM 102")
        arrList.Add("FIRM 103")
        arrList.Add("FIRM 104")
        arrList.Add("FIRM 105")
        arrList.Add("FIRM 106")
        arrList.Add("FIRM 107")
        arrList.Add("FIRM 108")
        arrList.Add("FIRM 109")
        arrList.Add("FIRM 110")
        arrList.Add("FIRM 111")
        arrList.Add("FIRM 112")

        ' ArrayList.IndexOf compares elements with Object.Equals, which for strings is an exact,
        ' case-sensitive ordinal match with no trimming. "FIRM 045" is found at index 44 and
        ' yields True, while "firm 045", "FIRM 45" and "FIRM 045 " all give -1. Passing Nothing
        ' also returns False, because no null element was added.
        If arrList.IndexOf(FirmName) >= 0 Then Return True

        ' Reached only when IndexOf returns -1. For example, "FIRM 113" is rejected here even
        ' though asCheckFirmForAIOCD accepts it.
        Return False
    End Function


    ''' <summary>
    ''' Uses the same lookup pattern as asCheckFirmForIMS, but the set is unordered and mixes names
    ''' from that list, such as "FIRM 088" and "FIRM 007", with names above 112 that only this check
    ''' accepts.
    ''' </summary>
    Function asCheckFirmForAIOCD(ByVal FirmName As String) As Boolean
        ' The list is rebuilt on every call, so an edit to the entries below takes effect without
        ' any cache to clear.
        Dim arrList As New ArrayList
        ' The order of entries only affects the index that IndexOf finds, not whether a name is
        ' accepted, so new names can go anywhere in this block.
        arrList.Add("FIRM 088")
        arrList.Add("FIRM 023")
        arrList.Add("FIRM 113")
        arrList.Add("FIRM 114")
        arrList.Add("FIRM 058")
        arrList.Add("FIRM 059")
        arrList.Add("FIRM 115")

        arrList.Add("FIRM 116")
        arrList.Add("FIRM 117")
        arrList.Add("FIRM 118")
        arrList.Add("FIRM 119")
        arrList.Add("FIRM 007")
        arrList.Add("FIRM 120")
        arrList.Add("FIRM 121")
        arrList.Add("FIRM 122")
        arrList.Add("FIRM 123")
        arrList.Add("FIRM 124")
        arrList.Add("FIRM 125")
        arrList.Add("FIRM 032")
        arrList.Add("FIRM 048")
        arrList.Add("FIRM 126")
        arrList.Add("FIRM 127")
        arrList.Add("FIRM 128")
        arrList.Add("FIRM 008")
        arrList.Add("FIRM 013")
        arrList.Add("FIRM 129")
        arrList.Add("FIRM 130")
        arrList.Add("FIRM 131")


        arrList.Add("FIRM 009")
        arrList.Add("FIRM 026")
        arrList.Add("FIRM 132")
        arrList.Add("FIRM 133")
        arrList.Add("FIRM 030")
        arrList.Add("FIRM 042")
        arrList.Add("FIRM 024")
        arrList.Add("FIRM 134")
        arrList.Add("FIRM 135")
        arrList.Add("FIRM 136")
        arrList.Add("FIRM 137")
        arrList.Add("FIRM 138")
        arrList.Add("FIRM 098")
        arrList.Add("FIRM 139")
        arrList.Add("FIRM 140")
        arrList.Add("FIRM 141")
        arrList.Add("FIRM 142")
        arrList.Add("FIRM 143")
        arrList.Add("FIRM 144")
        arrList.Add("FIRM 145")
        arrList.Add("FIRM 146")
        arrList.Add("FIRM 108")
        arrList.Add("FIRM 103")
        arrList.Add("FIRM 100")
        arrList.Add("FIRM 147")
        arrList.Add("FIRM 060")
        arrList.Add("FIRM 099")
        arrList.Add("FIRM 148")

        arrList.Add("FIRM 149")
        arrList.Add("FIRM 150")
        arrList.Add("FIRM 053")

        arrList.Add("FIRM 151")
        arrList.Add("FIRM 152")
        arrList.Add("FIRM 153")
        arrList.Add("FIRM 154")
        arrList.Add("FIRM 155")
        arrList.Add("FIRM 156")
        arrList.Add("FIRM 093")
        arrList.Add("FIRM 157")
        arrList.Add("FIRM 158")
        arrList.Add("FIRM 028")
        arrList.Add("FIRM 159")
        arrList.Add("FIRM 071")
        arrList.Add("FIRM 160")
        ' A name added more than once still passes the same way, because the result depends only
        ' on whether IndexOf finds at least one match.
        arrList.Add("FIRM 071")
        arrList.Add("FIRM 068")
        arrList.Add("FIRM 161")
        arrList.Add("FIRM 162")
        arrList.Add("FIRM 038")
        arrList.Add("FIRM 082")
        arrList.Add("FIRM 163")
        arrList.Add("FIRM 164")

        arrList.Add("FIRM 165")
        arrList.Add("FIRM 166")

        arrList.Add("FIRM 167")
        arrList.Add("FIRM 047")
        arrList.Add("FIRM 168")
        arrList.Add("FIRM 169")
        arrList.Add("FIRM 170")

        ' The match is exact and case-sensitive, as in the IMS check, so "FIRM 170" returns True
        ' while "FIRM 171" and "Firm 170" return False.
        If arrList.IndexOf(FirmName) >= 0 Then Return True

        ' Any name not in the list above, including Nothing and an empty string, ends here with
        ' False.
        Return False
    End Function



End Module
