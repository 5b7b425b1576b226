Imports System.IO
Imports Xunit

Public Class GetDINDetailsTests
    Private ReadOnly Ini As String = Path.Combine(Install, "MDAsearch.ini")

    <Fact>
    Public Sub WritesTheServiceReplyUnderTheDinAndKeepsOtherSections()
        File.WriteAllText(Ini, "[DIN07654321]" & vbCrLf & "MDA=earlier" & vbCrLf)
        Using New SoapStandIn(18721)
            Assert.Equal(0, RunProgram("GetDINDetails.exe", 60, "00123456", "mDA.1029"))
        End Using
        Assert.Equal({"[DIN07654321]", "MDA=earlier", "[DIN00123456]",
                      "MDA=RAMESH KUMAR SHARMA|SURESH KUMAR SHARMA|15/08/1970|MUMBAI|Approved"},
                     File.ReadAllLines(Ini).Where(Function(l) l <> "").ToArray())
    End Sub

    <Fact>
    Public Sub WritesNothingWhenTheLaunchKeyIsWrong()
        File.Delete(Ini)
        Using New SoapStandIn(18721)
            Assert.Equal(0, RunProgram("GetDINDetails.exe", 60, "00123456", "mDA.1028"))
        End Using
        Assert.False(File.Exists(Ini))
    End Sub
End Class
